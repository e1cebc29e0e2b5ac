/*
 * A print-preview tool strip that is bound to a PrintDocument and a PrintPreviewControl through
 * its Document and PreviewControl properties, then drives the preview's zoom, page layout and
 * start page from its buttons, zoom combo box and page text box. The document's BeginPrint,
 * PrintPage and EndPrint events count the rendered pages into noOfPages, and checkButtons sets the
 * navigation buttons from that count and the current StartPage. The page box is one-based; the
 * navigation buttons only rewrite its text, and its TextChanged handler clamps the number and
 * moves StartPage. The systemChange flag mutes the text handlers while the code itself rewrites a
 * box.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;

using CfrPart11.Properties;

namespace CfrPart11
{
	/// <summary>
	/// For design support for print preview
	/// </summary>
	[Designer("System.Windows.Forms.Design.ParentControlDesigner, System.Design",
	typeof(IDesigner))]
	[ToolboxBitmap(typeof(CfrPart11.PrintBar), "PrintBar.PrintBar.bmp")]
	internal class PrintBar : ToolStrip
	{
		/// <summary>
		/// Document
		/// </summary>
		private PrintDocument	document;
		/// <summary>
		/// PreviewControl
		/// </summary>
		private PrintPreviewControl previewControl;
		/// <summary>
		/// Number of pages
		/// </summary>
		private int noOfPages;
		/// <summary>
		/// SystemChange
		/// </summary>
		private bool systemChange;
		/// <summary>
		/// Design
		/// </summary>
		private System.ComponentModel.IContainer components;

#region Constructor

		internal PrintBar ()
		{
			// This is required for Windows Forms designer support.
			InitializeComponent();
		}

#endregion

#region Public Functions

		/// <summary>
		/// StartPage is zero-based, so the last page is noOfPages - 1. Before the first render
		/// noOfPages is 0, which leaves Next and Last enabled.
		/// </summary>
		private void checkButtons ()
		{
			// Set the buttons basesd on the values of Document and PreviewControl properties
			bool buttonState	= (document == null);
			// Print and page setup are enabled only while a document is bound.
			tsbPrint.Enabled			= !buttonState;
			tsbPrintProperties.Enabled	= !buttonState;

			bool tbState			= (previewControl == null);
			tscmbZoom.Enabled	= !tbState;

			if (previewControl != null)
			{
				if (previewControl.StartPage == 0)
				{
					tsbFirstPage.Enabled	= false;
					tsbPrevPage.Enabled		= false;
				}
				else
				{
					tsbFirstPage.Enabled	= true;
					tsbPrevPage.Enabled		= true;
				}

				// With 5 pages, StartPage 4 disables Next and Last.
				if (previewControl.StartPage == (noOfPages - 1))
				{
					tsbNextPage.Enabled	= false;
					tsbLastPage.Enabled	= false;
				}
				else
				{
					tsbNextPage.Enabled	= true;
					tsbLastPage.Enabled	= true;
				}
			}
			else
			{
				tsbFirstPage.Enabled	= false;
				tsbPrevPage.Enabled		= false;
				tsbNextPage.Enabled		= false;
				tsbLastPage.Enabled 	= false;
			}
		}
		
		/// <summary>
		/// Setting a document rechecks the buttons and hooks its print events, so every later
		/// render, including the preview's own renders, refreshes the page count.
		/// </summary>
		internal PrintDocument Document
		{
			get
			{
				return document;
			}
			set
			{
				document = value;
				checkButtons ();
				if (document != null)
				{
					// Together these three handlers keep noOfPages equal to the page count of the
					// most recent render.
					document.BeginPrint	+= new PrintEventHandler (document_BeginPrint);
					document.PrintPage	+= new PrintPageEventHandler (document_PrintPage);
					document.EndPrint		+= new PrintEventHandler (document_EndPrint);
				}
			}
		}

		private void document_EndPrint (object sender, PrintEventArgs e)
		{
			if (previewControl == null)
			{
				return;
			}

			// After each render, show page one again and reapply the zoom chosen in the combo box.
			previewControl.StartPage = 0;
			// The page box is reset to match StartPage; any TextChanged this raises reaches the
			// clamping handler with the new count.
			tstxtPageNo.Text = Resources.FirstPage;
			setZoom ();
			checkButtons ();
		}

		private void document_PrintPage (object sender, PrintPageEventArgs e)
		{
			// PrintPage fires once per rendered page, so after EndPrint this holds the page count.
			noOfPages++;
		}

		private void document_BeginPrint (object sender, PrintEventArgs e)
		{
			// Reset on every render so a re-rendered preview does not add to the old count.
			noOfPages = 0;
		}

		internal PrintPreviewControl PreviewControl
		{
			get
			{
				return previewControl;
			}
			set
			{
				// Once a control is bound, the zoom box and page navigation become available
				// through checkButtons.
				previewControl = value;
				checkButtons ();
				// FitPage switches the preview to AutoZoom the next time setZoom runs.
				tscmbZoom.Text = Resources.FitPage;
			}
		}

		/// <summary>
		/// Reads the preview's current zoom as a fraction, or 0.0 with no preview bound; setting
		/// writes the box text and applies it through setZoom.
		/// </summary>
		internal double Zoom
		{
			get
			{
				if (previewControl == null)
				{
					return 0.0;
				}

				return previewControl.Zoom;
			}
			set
			{
				// The value is a fraction while the box holds a percentage: 1.5 is shown as "150".
				tscmbZoom.Text = Convert.ToString (value * 100, CultureInfo.InvariantCulture);
				setZoom();
			}
		}

		/// <summary>
		/// Shows the print dialog on the bound document and prints only on OK; an invalid printer
		/// is reported in a message box instead of being thrown.
		/// </summary>
		private void tsbPrint_Click (object sender, EventArgs e)
		{
			try
			{
				PrintDialog dlg = new PrintDialog ();
				dlg.Document			= document;
				dlg.AllowCurrentPage	= true;
				dlg.AllowSelection		= true;
				dlg.AllowSomePages		= true;
				dlg.AllowPrintToFile	= false;
	
				if (DialogResult.OK == dlg.ShowDialog ())
				{
					document.Print();
				}
			}
			catch (InvalidPrinterException ex)
			{
				System.Globalization.CultureInfo ci = System.Globalization.CultureInfo.CurrentCulture;
				// CannotPrint is a format string that receives the exception's message.
				string errmsg = String.Format (ci,
					// i18n: cannotprint
					Resources.CannotPrint,
					ex.Message);
				MessageBox.Show (errmsg,
					// i18n: programname
					Resources.ProgramName,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error,
					MessageBoxDefaultButton.Button1);
			}
		}

		/// <summary>
		/// Page setup edits the document's page settings, so the preview is invalidated to render
		/// again with them, which also recounts the pages.
		/// </summary>
		private void tsbPrintProperties_Click (object sender, EventArgs e)
		{
			PageSetupDialog dlg = new System.Windows.Forms.PageSetupDialog ();
			dlg.Document = document;
			dlg.EnableMetric = true;

			if (dlg.ShowDialog () == DialogResult.OK)
			{
				// Refresh print preview in case of changes
				previewControl.InvalidatePreview ();
			}
		}

		/// <summary>
		/// Turns the combo box text into the preview zoom: the FitPage text selects AutoZoom;
		/// otherwise text such as "150%" loses its %, is parsed invariantly and divided by 100 to
		/// give 1.5. Empty text, a lone "." and values of zero leave the current zoom as it is.
		/// </summary>
		private void setZoom ()
		{
			if (previewControl == null)
			{
				return;
			}

			string zoom_Text = tscmbZoom.Text;
			if (zoom_Text.Equals (Resources.FitPage))
			{
				previewControl.AutoZoom = true;
			}
			else if (zoom_Text.Length > 0 && zoom_Text != ".")
			{
				previewControl.AutoZoom = false;
				if (zoom_Text.EndsWith ("%"))
				{
					zoom_Text = zoom_Text.Substring (0, zoom_Text.Length - 1);
				}

				double zoom_Value = Convert.ToDouble (zoom_Text, CultureInfo.InvariantCulture) / 100;
				if (zoom_Value > 0)
				{
					previewControl.Zoom = zoom_Value;
				}
			}
		}

		/// <summary>
		/// TextUpdate fires while typing and SelectedIndexChanged when an item is picked; both
		/// apply the zoom unless the code itself is changing the text.
		/// </summary>
		private void tscmbZoom_TextUpdate (object sender, EventArgs e)
		{
			if (!systemChange)
			{
				setZoom ();
			}
		}

		private void number_KeyPress (object sender, KeyPressEventArgs e)
		{
			// Shared by the zoom box and the page box. In the designer every key is swallowed;
			// otherwise only digits and backspace get through.
			isDesign =(Parent != null &&
				Parent.ToString().Equals("System.Windows.Forms.Design.DesignerFrame+OverlayControl",
					StringComparison.OrdinalIgnoreCase));
			if (isDesign) // in design mode
			{
				e.Handled = true;
			}
			else if ((e.KeyChar >= '0' && e.KeyChar <= '9') || (e.KeyChar == '\b'))
			{
				// Do nothing
			}
			else
			{
				e.Handled = true;
			}
		}

		private void tscmbZoom_SelectedIndexChanged (object sender, EventArgs e)
		{
			if (!systemChange)
			{
				setZoom ();
			}
		}

		/// <summary>
		/// On leaving the box, a bare number such as "150" is shown as "150%"; the FitPage text,
		/// compared ignoring case, is left unchanged.
		/// </summary>
		private void tscmbZoom_Leave (object sender, EventArgs e)
		{
			string zoom_text = tscmbZoom.Text;
			if (!zoom_text.Equals(Resources.FitPage, StringComparison.InvariantCultureIgnoreCase) && !zoom_text.EndsWith("%"))
			{
				// The flag makes handlers that check it ignore this change, so appending % does
				// not set the zoom again.
				systemChange = true;
				tscmbZoom.Text += "%";
				systemChange = false;
			}
		}

		private void tsbFirstPage_Click (object sender, EventArgs e)
		{
			// Setting the page text raises TextChanged, which moves StartPage before the buttons
			// are rechecked.
			tstxtPageNo.Text = Resources.FirstPage;
			checkButtons();
		}

		private void tsbLastPage_Click (object sender, EventArgs e)
		{
			// The page box is one-based, so the page count is also the number of the last page.
			tstxtPageNo.Text = noOfPages.ToString (CultureInfo.InvariantCulture);
			checkButtons();
		}

		/// <summary>
		/// Steps one page forward from the box text; going past the last page is pulled back by the
		/// TextChanged handler, and text that is not a number does nothing.
		/// </summary>
		private void tsbNextPage_Click (object sender, EventArgs e)
		{
			int i;
			if (!int.TryParse (tstxtPageNo.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out i))
			{
				return;
			}
			++i;
			tstxtPageNo.Text = i.ToString (CultureInfo.CurrentCulture);
			checkButtons();
		}

		/// <summary>
		/// Going below page 1 is pulled back to 1 by the TextChanged handler.
		/// </summary>
		private void tsbPrevPage_Click (object sender, EventArgs e)
		{
			int i;
			if (!int.TryParse (tstxtPageNo.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out i))
			{
				return;
			}
			--i;
			tstxtPageNo.Text = i.ToString (CultureInfo.InvariantCulture);
			checkButtons();
		}

		private void tstxtPageNo_TextChanged (object sender, EventArgs e)
		{
			if (systemChange)
			{
				return;
			}

			int i;
			// Non-numeric text, including an empty box, leaves StartPage unchanged.
			if (!int.TryParse (tstxtPageNo.Text, NumberStyles.Integer, CultureInfo.InvariantCulture, out i))
			{
				return;
			}

			// The flag stops the rewrite below from re-entering this handler. Values are clamped
			// to 1..noOfPages, so "9" with 5 pages becomes 5, and with 0 pages the result is 1.
			systemChange	= true;
			if (i > noOfPages)
			{
				i = noOfPages;
			}
			if (i < 1)
			{
				i = 1;
			}
			tstxtPageNo.Text = i.ToString (CultureInfo.InvariantCulture);
			systemChange		= false;

			// The one-based page box maps to the zero-based StartPage.
			previewControl.StartPage = i - 1;
			checkButtons();
		}

		/// <summary>
		/// Rows and Columns set how many pages the preview shows at once, while page navigation
		/// still steps one page at a time.
		/// </summary>
		private void tsbSinglePage_Click (object sender, EventArgs e)
		{
			tsbSinglePage.Checked		= true;
			tsbTwoPages.Checked		= false;
			tsbMultiplePages.Checked	= false;

			// The three layout buttons act as a radio group: 1x1, 1x2 or 2x2 pages.
			previewControl.Rows = 1;
			previewControl.Columns = 1;
			checkButtons();
		}

		private void tsbTwoPages_Click (object sender, EventArgs e)
		{
			tsbSinglePage.Checked		= false;
			tsbTwoPages.Checked		= true;
			tsbMultiplePages.Checked	= false;
			
			previewControl.Rows = 1;
			previewControl.Columns = 2;
			checkButtons();
		}

		private void tsbMultiplePages_Click (object sender, EventArgs e)
		{
			tsbSinglePage.Checked		= false;
			tsbTwoPages.Checked		= false;
			tsbMultiplePages.Checked	= true;

			previewControl.Rows = 2;
			previewControl.Columns = 2;
			checkButtons();
		}

#endregion

#region Windows Component Designer generated code

		/// <summary>
		/// Components created by the designer are released only on an explicit dispose, before the
		/// base ToolStrip disposes itself.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The order of the AddRange below is the on-screen order; texts, images and the zoom
		/// choices come from the resources for PrintBar.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CfrPart11.PrintBar));
			this.tsbPrint                     = new System.Windows.Forms.ToolStripButton();
			this.tsbPrintProperties           = new System.Windows.Forms.ToolStripButton();
			this.tscmbZoom                    = new System.Windows.Forms.ToolStripComboBox();
			this.tstZoom                      = new System.Windows.Forms.ToolStripLabel();
			this.tslblPage                    = new System.Windows.Forms.ToolStripLabel();
			this.tsbFirstPage                 = new System.Windows.Forms.ToolStripButton();
			this.tsbPrevPage                  = new System.Windows.Forms.ToolStripButton();
			this.tstxtPageNo                  = new System.Windows.Forms.ToolStripTextBox();
			this.tsbNextPage                  = new System.Windows.Forms.ToolStripButton();
			this.tsbLastPage                  = new System.Windows.Forms.ToolStripButton();
			this.tsbSinglePage                = new System.Windows.Forms.ToolStripButton();
			this.tsbTwoPages                  = new System.Windows.Forms.ToolStripButton();
			this.tsbMultiplePages             = new System.Windows.Forms.ToolStripButton();
			this.tstSpacer                    = new System.Windows.Forms.ToolStripLabel();
			this.SuspendLayout();
			// 
			// tsbPrint
			// 
			this.tsbPrint.DisplayStyle        = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbPrint, "tsbPrint");
			this.tsbPrint.Name                = "tsbPrint";
			this.tsbPrint.Click += new System.EventHandler(this.tsbPrint_Click);
			// 
			// tsbPrintProperties
			// 
			this.tsbPrintProperties.DisplayStyle  = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbPrintProperties, "tsbPrintProperties");
			this.tsbPrintProperties.Name      = "tsbPrintProperties";
			this.tsbPrintProperties.Click += new System.EventHandler(this.tsbPrintProperties_Click);
			// 
			// tscmbZoom
			// 
			this.tscmbZoom.Items.AddRange(new object[] {
			resources.GetString("tscmbZoom.Items"),
			resources.GetString("tscmbZoom.Items1"),
			resources.GetString("tscmbZoom.Items2"),
			resources.GetString("tscmbZoom.Items3"),
			resources.GetString("tscmbZoom.Items4"),
			resources.GetString("tscmbZoom.Items5"),
			resources.GetString("tscmbZoom.Items6"),
			resources.GetString("tscmbZoom.Items7"),
			resources.GetString("tscmbZoom.Items8"),
			resources.GetString("tscmbZoom.Items9"),
			resources.GetString("tscmbZoom.Items10")});
			this.tscmbZoom.Name     = "tscmbZoom";
			resources.ApplyResources(this.tscmbZoom, "tscmbZoom");
			this.tscmbZoom.Leave                  += new System.EventHandler(this.tscmbZoom_Leave);
			this.tscmbZoom.KeyPress               += new System.Windows.Forms.KeyPressEventHandler(this.number_KeyPress);
			this.tscmbZoom.TextUpdate             += new System.EventHandler(this.tscmbZoom_TextUpdate);
			this.tscmbZoom.SelectedIndexChanged   += new System.EventHandler(this.tscmbZoom_SelectedIndexChanged);
			// 
			// tstZoom
			// 
			this.tstZoom.Name                     = "tstZoom";
			resources.ApplyResources(this.tstZoom, "tstZoom");
			// 
			// tslblPage
			// 
			this.tslblPage.Name                   = "tslblPage";
			resources.ApplyResources(this.tslblPage, "tslblPage");
			// 
			// tsbFirstPage
			// 
			this.tsbFirstPage.DisplayStyle        = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbFirstPage, "tsbFirstPage");
			this.tsbFirstPage.Margin              = new System.Windows.Forms.Padding(0);
			this.tsbFirstPage.Name                = "tsbFirstPage";
			this.tsbFirstPage.Click              += new System.EventHandler(this.tsbFirstPage_Click);
			// 
			// tsbPrevPage
			// 
			this.tsbPrevPage.DisplayStyle         = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbPrevPage, "tsbPrevPage");
			this.tsbPrevPage.Margin               = new System.Windows.Forms.Padding(0);
			this.tsbPrevPage.Name                 = "tsbPrevPage";
			this.tsbPrevPage.Click               += new System.EventHandler(this.tsbPrevPage_Click);
			// 
			// tstxtPageNo
			// 
			this.tstxtPageNo.Name                 = "tstxtPageNo";
			resources.ApplyResources(this.tstxtPageNo, "tstxtPageNo");
			this.tstxtPageNo.KeyPress            += new System.Windows.Forms.KeyPressEventHandler(this.number_KeyPress);
			this.tstxtPageNo.TextChanged         += new System.EventHandler(this.tstxtPageNo_TextChanged);
			// 
			// tsbNextPage
			// 
			this.tsbNextPage.DisplayStyle         = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbNextPage, "tsbNextPage");
			this.tsbNextPage.Margin               = new System.Windows.Forms.Padding(0);
			this.tsbNextPage.Name                 = "tsbNextPage";
			this.tsbNextPage.Click               += new System.EventHandler(this.tsbNextPage_Click);
			// 
			// tsbLastPage
			// 
			this.tsbLastPage.DisplayStyle         = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbLastPage, "tsbLastPage");
			this.tsbLastPage.Margin               = new System.Windows.Forms.Padding(0);
			this.tsbLastPage.Name                 = "tsbLastPage";
			this.tsbLastPage.Click               += new System.EventHandler(this.tsbLastPage_Click);
			// 
			// tsbSinglePage
			// 
			this.tsbSinglePage.Checked            = true;
			this.tsbSinglePage.CheckState         = System.Windows.Forms.CheckState.Checked;
			this.tsbSinglePage.DisplayStyle       = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbSinglePage, "tsbSinglePage");
			this.tsbSinglePage.Name               = "tsbSinglePage";
			this.tsbSinglePage.Click             += new System.EventHandler(this.tsbSinglePage_Click);
			// 
			// tsbTwoPages
			// 
			this.tsbTwoPages.DisplayStyle         = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbTwoPages, "tsbTwoPages");
			this.tsbTwoPages.Name                 = "tsbTwoPages";
			this.tsbTwoPages.Click               += new System.EventHandler(this.tsbTwoPages_Click);
			// 
			// tsbMultiplePages
			// 
			this.tsbMultiplePages.DisplayStyle    = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			resources.ApplyResources(this.tsbMultiplePages, "tsbMultiplePages");
			this.tsbMultiplePages.Name            = "tsbMultiplePages";
			this.tsbMultiplePages.Click          += new System.EventHandler(this.tsbMultiplePages_Click);
			// 
			// tstSpacer
			// 
			this.tstSpacer.Name                   = "tstSpacer";
			resources.ApplyResources(this.tstSpacer, "tstSpacer");
			// 
			// PrintBar
			// 
			this.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.tsbPrint,
			this.tsbPrintProperties,
			this.tstZoom,
			this.tscmbZoom,
			this.tsbSinglePage,
			this.tsbTwoPages,
			this.tsbMultiplePages,
			this.tstSpacer,
			this.tslblPage,
			this.tsbFirstPage,
			this.tsbPrevPage,
			this.tstxtPageNo,
			this.tsbNextPage,
			this.tsbLastPage});
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private System.Windows.Forms.ToolStripButton tsbPrint;
		private System.Windows.Forms.ToolStripButton tsbPrintProperties;
		private System.Windows.Forms.ToolStripLabel tstZoom;
		/// <summary>
		/// Holds a percentage with or without a trailing %, or the FitPage text, which setZoom
		/// parses.
		/// </summary>
		private System.Windows.Forms.ToolStripComboBox tscmbZoom;
		private System.Windows.Forms.ToolStripButton tsbSinglePage;
		private System.Windows.Forms.ToolStripButton tsbTwoPages;
		private System.Windows.Forms.ToolStripButton tsbMultiplePages;
		private System.Windows.Forms.ToolStripLabel tstSpacer;
		private System.Windows.Forms.ToolStripLabel tslblPage;
		private System.Windows.Forms.ToolStripButton tsbFirstPage;
		private System.Windows.Forms.ToolStripButton tsbPrevPage;
		/// <summary>
		/// One-based page number; its TextChanged handler moves the preview's StartPage.
		/// </summary>
		private System.Windows.Forms.ToolStripTextBox tstxtPageNo;
		private System.Windows.Forms.ToolStripButton tsbNextPage;
		private System.Windows.Forms.ToolStripButton tsbLastPage;
#endregion
		/// <summary>
		/// Is Design
		/// </summary>
		private bool isDesign = true;
	}
}
