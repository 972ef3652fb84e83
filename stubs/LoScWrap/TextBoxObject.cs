// Stand-in for the VB text box inside the host's edit and grid controls (LO_SCWrap), as callers
// reach it late-bound: Text, Locked and BackColor as an OLE colour.
namespace LoScWrap
{
    using System.Drawing;
    using System.Windows.Forms;

    public sealed class TextBoxObject
    {
        internal readonly TextBox Box;

        internal TextBoxObject(TextBox box)
        {
            Box = box;
        }

        public string Text
        {
            get => Box.Text;
            set => Box.Text = value;
        }

        /// <summary>A locked box shows its text but takes no typing.</summary>
        public bool Locked
        {
            get => Box.ReadOnly;
            set
            {
                Color back = Box.BackColor;
                Box.ReadOnly = value;
                Box.BackColor = back;
            }
        }

        public int BackColor
        {
            get => ColorTranslator.ToOle(Box.BackColor);
            set => Box.BackColor = ColorTranslator.FromOle(value);
        }
    }
}
