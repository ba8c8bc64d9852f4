using System;
using System.ComponentModel;
using System.Data;
using System.Reflection;
using System.Resources;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Web20Tools.Feed.Atom;
using Web20Tools.Feed;
using Web20Tools.ExceptionFramework;

namespace Samples.Atom
{
	/// <summary>
	/// This sample demostrates the working of Atom Stream Class which Loads 
	/// a live Atom content from an existing Atom URL.
	/// </summary>
	public class AtomStream : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlForm Form1;
		protected System.Web.UI.WebControls.RadioButton rdSelectUrl;
		protected System.Web.UI.WebControls.DropDownList ddlURL;
		protected System.Web.UI.WebControls.RadioButton rdEnterUrl;
		protected System.Web.UI.WebControls.TextBox txtURL;
		protected System.Web.UI.WebControls.Button btnCreate;
		protected System.Web.UI.WebControls.Label lblMsg;
		protected System.Web.UI.WebControls.HyperLink hlOpenXML;
		protected System.Web.UI.WebControls.Label lblFeed;
		protected System.Web.UI.WebControls.DataGrid dgAtomFeed;
		protected System.Web.UI.WebControls.Label lblEntry;
		protected System.Web.UI.WebControls.DataGrid dgEntry;
		protected System.Web.UI.WebControls.HyperLink hlViewError;
		protected System.Web.UI.WebControls.Label lblError;

		private ResourceManager stringManager
		= new ResourceManager("Samples.SamplesResource", Assembly.GetExecutingAssembly());

		/// <summary>
		/// This method gets called when this page is visited for the first Time.
		/// It populates the controls with required text and attributes
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void Page_Load(object sender, System.EventArgs e)
		{
			//Loads the contents when the form is loaded  first. 
			//Repopulates the controls with the previously sent data after postback
			if (!IsPostBack)
			{
				//To fill URLs combo box
				fillURLs();
				
				txtURL.Enabled = false;
				txtURL.Text = stringManager.GetString("strHttp");
				rdSelectUrl.Checked = true;
				rdSelectUrl.Attributes.Add("OnClick",
                                           "return EnableDiableURLControls();");

				rdEnterUrl.Attributes.Add("OnClick",
											"return EnableDiableURLControls();");

				hlViewError.Attributes.Add("OnClick", "return ShowError();");
			}
		}
		protected override void OnInit(EventArgs e)
		{
			InitializeComponent();
			base.OnInit(e);
		}
		private void InitializeComponent()
		{

		}
		
		/// <summary>
		/// This method gets called when the 'Create' button gets Clicked.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void btnCreate_Click(object sender, System.EventArgs e)
		{
			try
			{
				//Method to load license
				License.LoadLicense();

				lblMsg.Text = stringManager.GetString("strBlank");
				if (rdSelectUrl.Checked)
				{
					AtomFeed atomObject
                        = AtomFeed.Load(ddlURL.SelectedValue);

					ddlURL.Enabled = true;
					txtURL.Enabled = false;
                    
					ClientScript.RegisterClientScriptBlock(
                                   System.Type.GetType("System.String"),
                                   "",
                                   "<script language='javascript'>" +
                                   "window.open('AtomShowStream.aspx?url=" +
                                   HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(ddlURL.SelectedValue)) +
                                   "');</script>");
				}
				else
				{
					//To check whether the URL begins with 'http://' or 'https://'
					//If neither, append 'http://' to the beginning of the URL
					if(! txtURL.Text.ToUpper().StartsWith("http://".ToUpper()) && ! txtURL.Text.ToUpper().StartsWith("https://".ToUpper()))
					{
						//Append 'http://' to the beginning of the URL
						//to successfully open the URL separately
						txtURL.Text = "http://" + txtURL.Text;
					}
				    
					AtomFeed atomObject
                        = AtomFeed.Load(txtURL.Text);

					txtURL.Enabled = true;
					ddlURL.Enabled = false;
					ClientScript.RegisterClientScriptBlock(
									System.Type.GetType("System.String"),
									"",
									"<script language='javascript'>" +
									"window.open('" +
                                    "AtomShowStream.aspx?url=" +
									HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtURL.Text)) +
									"');</script>");
				}

				hlViewError.Text = stringManager.GetString("strBlank");

				hlViewError.NavigateUrl = stringManager.GetString("strBlank");

				lblError.Text = stringManager.GetString("strBlank");				
			}
			catch (AtomReaderException readerEx)
			{
				hlOpenXML.Text = stringManager.GetString("strBlank");
				txtURL.Enabled = false;
				txtURL.Text = stringManager.GetString("strHttp");
				rdSelectUrl.Checked = true;
				rdEnterUrl.Checked = false;
				
				if(readerEx.Message == stringManager.GetString("strUnlicensed"))
				{
					lblMsg.Text = 
						stringManager.GetString("strLicenseException");
				}
				else
				{
					lblMsg.Text = 
						stringManager.GetString("strErrorReading");
				}

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = readerEx.Message;
			}
			catch (InvalidLicenseException invlEx)
			{
				hlOpenXML.Text = stringManager.GetString("strBlank");

				txtURL.Enabled = false;
				txtURL.Text = stringManager.GetString("strHttp");
				rdSelectUrl.Checked = true;
				rdEnterUrl.Checked = false;
				
				lblMsg.Text = 
					stringManager.GetString("strLicenseException");

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = invlEx.Message;
			}
			catch (InvalidLicenseInfoException licEx)
			{
				hlOpenXML.Text = stringManager.GetString("strBlank");

				txtURL.Enabled = false;
				txtURL.Text = stringManager.GetString("strHttp");
				rdSelectUrl.Checked = true;
				rdEnterUrl.Checked = false;
				
				lblMsg.Text =
					stringManager.GetString("strInvalidLicenseInfo");

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = licEx.Message;
			}
			catch (Exception Ex)
			{
				hlOpenXML.Text = stringManager.GetString("strBlank");

				txtURL.Enabled = false;
				txtURL.Text = stringManager.GetString("strHttp");
				rdSelectUrl.Checked = true;
				rdEnterUrl.Checked = false;
				
				lblMsg.Text = 
					stringManager.GetString("strErrorReading");

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = Ex.Message;
			}
		}


		/// <summary>
		/// This method is called to fill the URLs combo box.
		/// </summary>
		private void fillURLs()
		{
			ddlURL.Items.Add(new ListItem(stringManager.GetString("strAtom03Url"),
								stringManager.GetString("strAtom03Url")));

			ddlURL.Items.Add(new ListItem(stringManager.GetString("strAtom10Url"),
								stringManager.GetString("strAtom10Url")));
			
		}
	}
}
