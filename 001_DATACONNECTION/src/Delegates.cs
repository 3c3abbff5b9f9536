/*
 * Delegate signatures passed between forms, panels and helpers for callbacks, progress reporting
 * and work on the UI thread.
 */
using System.Windows.Forms;

namespace DATACONNECTION
{
    public delegate void DelSelectTab(TabPage tabPage);  //各Tab機能から、FormMain内のPanelを呼び出す。
    public delegate void DelCloseMainForm();
    public delegate void DelSetRange(int start, int end);
    public delegate void DelShowSecret();
    public delegate void DelStartProgress(int min, int max, string state);
    public delegate void DelReportProgress(int progress);
    public delegate void DelEndProgress();
    public delegate void DelSetStartup();

    /// <summary>
    /// color is an object that defaults to null, so callers may omit it.
    /// </summary>
    delegate void DelChangeStatus(string status, object color = null);

    public delegate void DelEnableButtons(bool enable);

    /// <summary>
    /// Used with Control.Invoke to run parameterless UI updates on the UI thread, as ButtonPanel
    /// does.
    /// </summary>
    delegate void DelTouchControl();
    delegate bool DelTouchControlReturnBool();

    public delegate void DelUsbAttach(bool isAttached);
    public delegate void DelUsbTransfer(bool isTransferring);
    public delegate void DelUsbReady(bool isReady);

    delegate void DelGetUpdateInformationFromServer();
    /// <summary>
    /// VersionManager also passes status text in the date slot, with empty version and size.
    /// </summary>
    delegate void DelShowUpdateInformation(string version, string date, string size);
}
