/*
 * A TextBox that accepts only digit characters. On every change it cuts the text at the first
 * non-digit and shows an error while the text is empty.
 */
namespace BELLERO.Components
{
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;

	/// <summary>
	/// Summary description for TextBoxNumeric.
	/// </summary>
	public class TextBoxNumeric : System.Windows.Forms.TextBox
	{
		private System.Windows.Forms.ErrorProvider errorProvider;
    private System.ComponentModel.Container components = null;

    public TextBoxNumeric()
    {
      InitializeComponent();
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.errorProvider = new System.Windows.Forms.ErrorProvider();
      this.errorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink;
      this.errorProvider.DataMember = null;
      this.TextChanged += new System.EventHandler(this.OnTextChanged);
    }

    /// <summary>
    /// Writing Text in the catch raises TextChanged again, so this handler reruns on the trimmed
    /// text and updates the error icon.
    /// </summary>
    private void OnTextChanged(object sender, System.EventArgs e)
    {
      TextBoxNumeric tb = (TextBoxNumeric)sender;
      string digits = "";
      try
      {
        string s = tb.Text;
        foreach (char c in s)
        {
          if (Char.IsDigit(c))
          {
            digits += c;
          }
          else
          {
            // Leaves the loop early, so digits holds only what came before the first non-digit;
            // "12a34" becomes "12".
            throw new Exception();
          }
        }

        if (digits.Length > 0)
        {
          this.errorProvider.SetError(this, "");
        }
        else
        {
          this.errorProvider.SetError(this, "Mandatory field");
        }
      }
      catch (Exception)
      {
        tb.Text = digits;
        // Keeps the caret at the end after the text is replaced.
        tb.SelectionStart = tb.TextLength;
      }
    }
  }
}
