/*
 * Holds fixed layout values for the Windows Forms screens: points, sizes, fonts and colors,
 * grouped by screen area into nested structs of constants and static readonly fields. None of
 * these fields can be reassigned at run time. Callers read them through the struct names, such as
 * DCVisual.GridCell.CELL_HEIGHT.
 */
using System.Drawing;

namespace DATACONNECTION
{
    /// <summary>
    /// DCVisual has no members of its own; each nested struct only groups its values.
    /// </summary>
    public class DCVisual
    {
        /// <summary>
        /// Ui㊤?
        /// </summary>
        public struct Tab
        {
            /// <summary>
            /// Several ADJUST_ values hold negative components, such as Size(-8, -50), which cannot
            /// be real sizes. They only make sense as offsets added to another position or size.
            /// </summary>
            public const int ADJUST_TAB_WIDTH = -2;
            public const int TAB_HEIGHT = 24;
            //珂旋砃隅
            public static readonly Point    ADJUST_LOCATION_MAIN        = new Point( 0, 0);
            //珂旋砃Л
            public static readonly Point    ADJUST_LOCATION_SUB         = new Point( 0, 0);
            //珂旋USB隅
            public static readonly Point    ADJUST_LODATION_PANEL        = new Point(0, 0);
            //珂旋鍚隅
            public static readonly Point    ADJUST_LODATION_GRID         = new Point(0, 56);


            //珂旋厗靲隅
            public static readonly Point    ADJUST_LODATION_BUTTON_PANEL= new Point(-2, -2);
            //珂旋砃隅苤?
            public static readonly Size     ADJUST_SIZE_MAIN            = new Size(-8, -50);
            //珂旋砃Л苤?
            public static readonly Size     ADJUST_SIZE_SUB             = new Size(-4, -26);
            //珂旋USB隅苤?
            public static readonly Size     ADJUST_SIZE_PANEL           = new Size(-4, -8);
            //珂旋鍚隅苤?
            public static readonly Size     ADJUST_SIZE_GRID            = new Size(2, 0);

            //TAB硉觏?
            public static readonly Size     TAB_SIZE                    = new Size(160, 22);
            /// <summary>
            /// Each Font here is created once, when the struct's static fields are first
            /// initialized, and the same object is shared by every reader. Disposing it through one
            /// control would affect every other user of it.
            /// </summary>
            public static readonly Font     TAB_FONT                    = new System.Drawing.Font("Arial Unicode MS", 11.00F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            public static readonly Point    LOCATION                    = new Point(-2, 20);
        }
        /// <summary>
        /// IndexPanelm硉觏?
        /// </summary>
        public struct IndexPanel
        {
            //startカ離諉?
            public static readonly Point PANEL_LOCATION = new Point(8, 8);           //応隅談离
            public static readonly Size PANEL_SIZE = new Size(240, 40);               //panel苤?
            public static readonly Size LOCATION_ADJUST = new Size(-4, 0);           //panel畣髡
            public static readonly Size SIZE_TEXTBOX = new Size(40, 12);              //TextBox苤?
            public static readonly Font FONT_LABEL = new Font("Arial Unicode MS", 9F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);

        }
        /// <summary>                                       
        /// Flexm双恀鍚隅硉觏?
        /// </summary>
        public struct GridCell
        {
            //鍚隅苤?
            public const int CELL_HEIGHT = 20;          //value苤?
            public const int CELL_WIDTH = 136;          //value苤?
            //叢硉
            public static readonly Font FONT_CELL = new Font("Arial", 10F, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            /// <summary>
            /// FONT_CELL, FONT_TITLE_CELL and FONT_TITLE_CELL_FOR_MEM carry identical settings but
            /// are separate objects. Any one of them can be changed here without touching the
            /// others.
            /// </summary>
            public static readonly Font FONT_TITLE_CELL = new Font("Arial", 10F, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            public static readonly Font FONT_TITLE_CELL_FOR_MEM = new Font("Arial", 10F, FontStyle.Bold, GraphicsUnit.Point, (byte)0);
            public static readonly Color COLOR_FORE_ENABLE = Color.Black;
            public static readonly Color COLOR_FORE_DISABLE = Color.DimGray;
            public static readonly Color COLOR_BACK_ENABLE = Color.White;
            public static readonly Color COLOR_BACK_DISABLE = Color.LightGray;
            public static readonly Color COLOR_BACK_TITLE = Color.DarkGray;
            public static readonly Color COLOR_FORE_TITLE_HEADER = Color.White;
            public static readonly Color COLOR_BACK_TITLE_HEADER = Color.Black;
            public static readonly Color COLOR_BACK_MEM_ODD = Color.AliceBlue;
            public static readonly Color COLOR_BACK_MEM_EVEN = Color.GhostWhite;
            public static readonly Color COLOR_FORE_MEM_ERR = Color.Red;
            public static readonly Color COLOR_BORDER = Color.Black;
        }
        /// <summary>                                       
        /// Input硉觏?
        /// </summary>
        public struct InputForm
        {
            //PanelPaneltop媼隅
            public const int PANEL_WIDTH = 80;      //応隅ㄛ砃棻苤?
            public const int PANEL_HEIGHT = 160;    //応隅ㄛ砃怴苤?
            public const int PANEL_TOP = 80;        //応隅ㄛ咖儯釬哽遙鍚 硉
            public const int BAR_THICKNESS = 8;     //鍚隅啤
            public const int BUTTON_HEIGHT = 24;    //噫沓苤?
            public const int SCROLLBAR_WIDTH = 50;  //Е苤?
            public const int SCROLLBAR_GAP = 10;
            /// <summary>
            /// PANEL_COLOR is the only non-integer in InputForm. The integer constants above can
            /// appear in const expressions and switch labels, unlike the readonly Point, Size, Font
            /// and Color fields.
            /// </summary>
            public static readonly Color PANEL_COLOR = Color.LightSkyBlue;
        }
    }
}
