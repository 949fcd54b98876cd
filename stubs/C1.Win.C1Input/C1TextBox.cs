// Stand-in for the commercial input box C1.Win.C1Input.C1TextBox, which no registry serves:
// a Windows Forms TextBox with the members the project calls (Value, and the designer's
// initialisation through ISupportInitialize). MaxLength and PasswordChar are the TextBox's own.
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public class C1TextBox : TextBox, ISupportInitialize
    {
        /// <summary>The box's value: its text.</summary>
        public object Value
        {
            get { return Text; }
            set { Text = value == null ? "" : value.ToString(); }
        }

        public void BeginInit() { }

        public void EndInit() { }
    }
}
