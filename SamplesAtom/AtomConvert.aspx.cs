using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Resources;
using System.Reflection;
using Web20Tools.Feed;
using Web20Tools.Feed.Atom;
using Web20Tools.ExceptionFramework;

namespace Samples.Atom
{
	/// <summary>
	/// This class is used to load the license information.
	/// </summary>
	public class License
	{
		private License()
		{
			
		}

		public static void LoadLicense()
		{
			
			AtomLicenseContext.LoadLicenseInfo(
							   "License Key",
							   "License Owner");
			}
	}
	
	/// <summary>
	/// This sample demonstrates the working of the AtomConvert class which converts the format versions between Atom 1.0 and Atom 0.3.
	/// </summary>
	public class AtomConvert : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlForm Form1;
		protected System.Web.UI.WebControls.Label lblCreated;
		protected System.Web.UI.WebControls.HyperLink hlOpenXMLtop;
		protected System.Web.UI.WebControls.RadioButton rdSelectUrl;
		protected System.Web.UI.WebControls.DropDownList ddlURL;
		protected System.Web.UI.WebControls.RadioButton rdEnterUrl;
		protected System.Web.UI.WebControls.TextBox txtURL;
		protected System.Web.UI.WebControls.Label lblConvertVer;
		protected System.Web.UI.WebControls.DropDownList ddlConvertVer;
		protected System.Web.UI.WebControls.Button btnLoad;
		protected System.Web.UI.WebControls.Label lblMsg;
		protected System.Web.UI.WebControls.Label lblCreatedBottom;
		protected System.Web.UI.WebControls.HyperLink hlOpenXML;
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
										"return EnableDisableURLControls();");

				rdEnterUrl.Attributes.Add("OnClick",
										"return EnableDisableURLControls();");

				hlViewError.Attributes.Add("OnClick", "return ShowError();");

				//To add attributes to the buttons
				LoadAttribute();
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
		/// This method is called when the 'Load' button is clicked.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void btnLoad_Click(object sender, System.EventArgs e)
		{
			try
			{
				//Method to load license
				License.LoadLicense();

				//To add attributes to the buttons
				LoadAttribute();

				//Call to generic method to convert the file
				Convert();
				
				hlViewError.Text = stringManager.GetString("strBlank");

				hlViewError.NavigateUrl = stringManager.GetString("strBlank");

				lblError.Text = stringManager.GetString("strBlank");
			}
			catch(AtomReaderException readerEx)
			{
				if(readerEx.Message == stringManager.GetString("strUnlicensed"))
				{
					lblMsg.Text = 
						stringManager.GetString("strLicenseException");
				}
				else
				{
					lblMsg.Text = readerEx.Message;
				}
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");

				Session["AtomFeed"] = null;

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = readerEx.Message;
			}
			catch (InvalidLicenseException invlEx)
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");
				
				lblMsg.Text = 
					stringManager.GetString("strLicenseException");

				Session["AtomFeed"] = null;

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = invlEx.Message;
			}
			catch (InvalidLicenseInfoException licEx)
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");
								
				lblMsg.Text =
					stringManager.GetString("strInvalidLicenseInfo");

				Session["AtomFeed"] = null;

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = licEx.Message;
			}
			catch (Exception Ex)
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");

				lblMsg.Text = 
					stringManager.GetString("strConvertError");
					
				Session["AtomFeed"] = null;

				hlViewError.Text = stringManager.GetString("strViewError");
								
				hlViewError.NavigateUrl = "#";

				lblError.Text = Ex.Message;
			}
		}
		
		/// <summary>
		/// This method is called to load the required attributes to show the button.
		/// </summary>
		private void LoadAttribute()
		{
			//Load the attribute on the click of the 'Convert' button to check if the URL field is empty.			
			btnLoad.Attributes.Add("OnClick",
									"return checkURL();");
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
		
		/// <summary>
		/// This method is called to convert a Atom 0.3 format feed to Atom 1.0 
		/// format feed or an Atom 1.0 format feed to an Atom 0.3 format feed depending on the value selected in the convert option dropdown.
		/// </summary>
		private void Convert()
		{
			//Declaring a string feed URL to store the selected URL value or the value entered in the text box
			string strUrl = string.Empty;
			bool bIsConverted = false;

			//Check if the radio button to select URL is checked
			if (rdSelectUrl.Checked)
			{
				//Get the url from the drop down list and store it in URL variable
				strUrl = ddlURL.SelectedValue;
			}

			//Check if the radio button to enter URL is checked
			if(rdEnterUrl.Checked)
			{
				//To check whether the URL begins with 'http://' or 'https://'
				//If neither, append 'http://' to the beginning of the URL
				if(! txtURL.Text.ToUpper().StartsWith("http://".ToUpper()) && ! txtURL.Text.ToUpper().StartsWith("https://".ToUpper()))
				{
					//Append 'http://' to the beginning of the URL
					//to successfully open the URL separately
					txtURL.Text = "http://" + txtURL.Text;
				}
				
				strUrl = txtURL.Text;
			}
					
			//Atom feed class declared to load the contents of the URL 
			//and as a reference to check the version of the feed as it is used for further checking
			AtomFeed atomObject = AtomFeed.Load(strUrl);

			//Check if the convert version selected is 0.3
			if (ddlConvertVer.SelectedValue == "0.3")
			{
				if(atomObject.Version != AtomVersion.Atom03)
				{
					//Atom feed loaded as an AtomFeed10 format feed to call the Convert() method
					AtomFeed10 atomObject10 = AtomFeed10.Load(strUrl);
				
					//Atom feed declared to store the converted Atom 1.0 format feed to Atom 0.3 format feed
					AtomFeed03 convertedFeed = atomObject10.Convert(AtomVersion.Atom03);
					bIsConverted = true;

					lblMsg.Text = stringManager.GetString("strBlank");

					//Used to store the Atom Feed in the session state so the the feed can be vewed.
					Session.Add("AtomFeed", convertedFeed);
				}
				else
				{
					lblMsg.Text = 
						String.Format(stringManager.GetString("strFeedMsg"), "0.3");
					 
					lblCreated.Text = stringManager.GetString("strBlank");

					lblCreatedBottom.Text = stringManager.GetString("strBlank");

					hlOpenXML.Text = stringManager.GetString("strBlank");

					hlOpenXMLtop.Text = stringManager.GetString("strBlank");
						
					Session["AtomFeed"] = null;
				}
			}

			//Check if the convert version selected is 1.0
			if (ddlConvertVer.SelectedValue == "1.0")
			{
				if(atomObject.Version != AtomVersion.Atom10)
				{
					//Feed loaded as an Atom 0.3 version to call the convert() method
					AtomFeed03 atomObject03 = AtomFeed03.Load(strUrl);
					
					//Atom feed declared to store the converted Atom 0.3 format feed to Atom 1.0 format feed
					AtomFeed10 convertedFeed = atomObject03.Convert(AtomVersion.Atom10);	
					bIsConverted = true;

					lblMsg.Text = stringManager.GetString("strBlank");

					//Used to store the Atom Feed in the session sate so the the feed can be vewed.
					Session.Add("AtomFeed", convertedFeed);
				}
				else
				{
					lblMsg.Text = 
						String.Format(stringManager.GetString("strFeedMsg"), "1.0");
					 
					lblCreated.Text = stringManager.GetString("strBlank");

					lblCreatedBottom.Text = stringManager.GetString("strBlank");

					hlOpenXML.Text = stringManager.GetString("strBlank");
				
					hlOpenXMLtop.Text = stringManager.GetString("strBlank");

					Session["AtomFeed"] = null;
				}
			}
	
			//Check if the feed is converted
			if(bIsConverted)
			{
				lblCreated.Text = stringManager.GetString("strCreated");

				lblCreatedBottom.Text = stringManager.GetString("strCreated");
				
				hlOpenXML.Text = stringManager.GetString("strClick");

				hlOpenXMLtop.Text = stringManager.GetString("strClick");

				//Page name where the Feed entry is stored to be shown in XML File
				hlOpenXML.NavigateUrl = "AtomShowFeed.aspx";
				
				hlOpenXMLtop.NavigateUrl = "AtomShowFeed.aspx";
				
				//Open the new XML file in a new browser window
				hlOpenXML.Target="_blank";

				hlOpenXMLtop.Target="_blank";

				lblMsg.Text = stringManager.GetString("strBlank");
			}
		}
	}
}
