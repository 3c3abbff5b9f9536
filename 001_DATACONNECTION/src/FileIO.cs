/*
 * Wraps a local directory check and the standard open, save and image-save dialogs. Each dialog
 * method returns the chosen path, or null when the user closes the dialog without OK.
 */
using System.IO.Ports;
using System.Windows.Forms;
using System.Drawing;

namespace DATACONNECTION
{
    /// <summary>
    /// 共通処理(ファイル入出力)
    /// </summary>
    static class FileIO
    {
        /// <summary>
        /// The fixed local directory that CreateDirectory makes when it is missing.
        /// </summary>
        public const string PATH = @"C:\Elnozo\12Series\DataConnection";          //!<ファイルパス

        /// <summary>
        /// ディレクトリを作成します
        /// </summary>
        /// <returns>DataConnection12が使用するディレクトリが存在するかどうか</returns>
        public static bool CreateDirectory()
        {
            //PATHのディレクトリが存在しない
            if (!System.IO.Directory.Exists(PATH))
            {
                //PATHのディレクトリを作成
                System.IO.Directory.CreateDirectory(PATH);
                // false means the directory was missing and has just been created; true means it
                // was already there.
                return false;
            }
            return true;
        }

        /// <summary>
        /// ファイルを開く
        /// </summary>
        /// <param name="extention">拡張子</param>
        /// <param name="defaultDirectory">デフォルトディレクトリ</param>
        /// <returns>ファイルパス</returns>
        public static string OpenFile(string extention, string defaultDirectory)
        {
            OpenFileDialog openFileDialog = new OpenFileDialog();
            openFileDialog.Title = FsmText.TITLE_OPEN_FILE;
            openFileDialog.InitialDirectory = defaultDirectory;
            // extention serves as both the label and the pattern, so "*.xml" gives the filter
            // "File(*.xml)|*.xml". Callers must therefore pass a wildcard pattern, not a bare
            // extension.
            openFileDialog.Filter = "File(" + extention + ")|" + extention;
            openFileDialog.FilterIndex = 2;
            // RestoreDirectory puts the process's current directory back after the dialog has
            // moved it.
            openFileDialog.RestoreDirectory = true;
            // The dialog rejects names of files or folders that do not exist, so the returned path
            // named an existing file when it was chosen.
            openFileDialog.CheckFileExists = true;
            openFileDialog.CheckPathExists = true;
            if (openFileDialog.ShowDialog() != DialogResult.OK)
            {
                return null;
            }
            return openFileDialog.FileName;
        }

        /// <summary>
        /// ファイルを保存する
        /// </summary>
        /// <param name="extention">拡張子</param>
        /// <param name="defaultDirectory">デフォルトディレクトリ</param>
        /// <returns>ファイルパス</returns>
        public static string SaveFile(string extention, string defaultDirectory)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Title = FsmText.TITLE_SAVE_FILE;
            saveFileDialog.InitialDirectory = defaultDirectory;
            saveFileDialog.Filter = "File(" + extention + ")|" + extention;
            saveFileDialog.FilterIndex = 2;
            saveFileDialog.RestoreDirectory = true;
            // With CheckFileExists off the user can type a new name, and with OverwritePrompt off
            // an existing file is returned without any confirmation.
            saveFileDialog.CheckFileExists = false;
            saveFileDialog.CheckPathExists = true;
            saveFileDialog.OverwritePrompt = false;
            if (saveFileDialog.ShowDialog() != DialogResult.OK)
            {
                return null;
            }
            return saveFileDialog.FileName;
        }

        public static string SaveImageFile(string extention, string defaultDirectory, Image saveImage)
        {
            // The PictureBox only holds the bitmap that gets written out; it is never shown.
            PictureBox pictureBox1 = new PictureBox();

            SaveFileDialog saveFileDialog1 = new SaveFileDialog();

            // Unlike SaveFile, no Title, FilterIndex or RestoreDirectory is set, so the dialog
            // keeps its defaults and may leave the current directory changed.
            saveFileDialog1.Filter = "Image files (" + extention + ")|" + extention;

            saveFileDialog1.InitialDirectory
                    = defaultDirectory;
            if (saveFileDialog1.ShowDialog() != DialogResult.OK)
            {
                return null;
            }
            // The image is also put on the clipboard, which replaces whatever the user had on the
            // clipboard; a copy of the image is saved as a JPEG file.
            Clipboard.SetImage(saveImage);
            pictureBox1.Image = new Bitmap(saveImage);
            pictureBox1.Image.Save(saveFileDialog1.FileName, System.Drawing.Imaging.ImageFormat.Jpeg);
            return saveFileDialog1.FileName;
        }
    }
}
