/*
 * Contracts for tab contents that expose a panel and receive their tab page, and for progress
 * reporting called in start, update, end order.
 */
using System.Windows.Forms;

namespace DATACONNECTION
{
    public interface ITabPanel
    {
        Panel mainPanel { get; }
        TabPage tabPage { set; }
    }

    public interface IProgressBar
    {
        void ProgressBarStart(int startValue, int endValue, string state);
        void ProgressBarUpdate(int value);
        void ProgressBarEnd();
    }
}
