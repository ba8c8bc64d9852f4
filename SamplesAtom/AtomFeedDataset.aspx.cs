using System;
using System.Data;
using System.ComponentModel;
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
using System.Data.SqlClient;
using System.Globalization;

namespace Samples.Atom
{
	/// <summary>
	/// This sample demostrates the working of Atom's dataset feature
	/// which creates an atom feed from an external datatable.
	/// </summary>
	public class AtomFeedDataset : System.Web.UI.Page
	{
		protected System.Web.UI.HtmlControls.HtmlForm Form1;
		protected System.Web.UI.WebControls.Label lblCreated;
		protected System.Web.UI.WebControls.HyperLink hlOpenXMLtop;
		protected System.Web.UI.WebControls.DropDownList ddlVersions;
		protected System.Web.UI.WebControls.TextBox txtConnection;
		protected System.Web.UI.WebControls.TextBox txtFeedQuery;
		protected System.Web.UI.WebControls.TextBox txtEntriesQuery;
		protected System.Web.UI.WebControls.Button btnSave;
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
				//Method to load the default values in the controls
				loadAttributes();

				hlViewError.Attributes.Add("OnClick",
											"return ShowError();");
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
		/// This method is called to add the elements to the Version dropdown.
		/// </summary>
		private void fillVersions()
		{
			ddlVersions.Items.Add("Atom 0.3");
			ddlVersions.Items.Add("Atom 1.0");
		}
		
		/// <summary>
		/// This method is called when this page is loaded first.
		/// It loads the initial values in the required controls.
		/// </summary>
		private void loadAttributes()
		{
			//To set the Version to be selected
			fillVersions();

			ddlVersions.Attributes.Add("OnChange",
									"changeDropdown();");

			txtConnection.Text = 
				stringManager.GetString("strConnectionString");

			txtFeedQuery.Text =
				stringManager.GetString("strFeedQuery");
				
			txtEntriesQuery.Text = 
					stringManager.GetString("strEntryQuery"); 
		}
		
		/// <summary>
		/// This method is called when the 'Save' Button is clicked
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected void btnSave_Click(object sender, System.EventArgs e)
		{
			try
			{
				//Method to load license
				License.LoadLicense();

				//Creates the connection object with the connection string of the resources, closed on every path
				using (SqlConnection connection
					= new SqlConnection(stringManager.GetString("strConnectionString")))
				{
					connection.Open();
				
					//Creates the dataAdapter object that fills the DataSet object named 'Feed'
					SqlDataAdapter dataAdapter
	                    = new SqlDataAdapter(stringManager.GetString("strFeedQuery"), connection);

					DataSet dsFeed = new DataSet();
					dsFeed.Locale= CultureInfo.InvariantCulture;
					dataAdapter.Fill(dsFeed);
				
					dataAdapter
						= new SqlDataAdapter(stringManager.GetString("strEntryQuery"), connection);

					DataSet dsEntry = new DataSet();
					dsEntry.Locale= CultureInfo.InvariantCulture;
				
					dataAdapter.Fill(dsEntry);

					//Checks whether the selected Version has the text 'Atom 1.0' and if the selector
					//is 'True' calls the method to save Atom1.0 type feed and entries.
					if(ddlVersions.SelectedItem.Text.Equals("Atom 1.0"))
					{
						saveAtom10(dsFeed, dsEntry);
					}
					else
					{
						//Method to save atom 0.3 type feed and entries
						saveAtom03(dsFeed, dsEntry);
					}
				}

				hlViewError.Text = stringManager.GetString("strBlank");

				hlViewError.NavigateUrl = stringManager.GetString("strBlank");

				lblError.Text = stringManager.GetString("strBlank");
			}
			catch (InvalidLicenseException invlEx)
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");
				
				lblMsg.Text = 
					stringManager.GetString("strLicenseException");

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
					stringManager.GetString("strErrorCreating");

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = Ex.Message;
			}
		}
		
		/// <summary>
		/// This method is called to save the Atom 1.0 version of the Feed and Entries
		/// from the type Datatable to the Feed
		/// </summary>
		/// <param name="dsFeed">DataSet object which has elements of Feed element in Atom.</param>
		/// <param name="dsEntry">DataSet object which has elements of Entry element in Atom.</param>
		private void saveAtom10(
                DataSet dsFeed, 
                DataSet dsEntry)
		{
			try
			{
				//Declares object of type Atom 1.0, which is the version to which the is stored
				AtomFeed10 atomObject = new AtomFeed10();

				//Declares link element object
				AtomLink linkElement = new AtomLink(); 

				//Declared person element object
				AtomPersonConstruct personElement
                    = new AtomPersonConstruct();

				//Declared date element object
				AtomDateConstruct dateElement
                    = new AtomDateConstruct();

				//Loops through the Atom table values one by one
				//and assigns value to the title element of atomObject
				for (int iFeedLoop = 0; 
                    iFeedLoop < dsFeed.Tables[0].Rows.Count; 
                    iFeedLoop++)
				{
					//Declared content element object with the datarow value
					AtomContentConstruct titleElement
                        = new AtomContentConstruct("Title",
												dsFeed.Tables[0].Rows[0]["Title"].ToString());
					//Assigns value to the  title element of atom
					atomObject.Title = titleElement;

					//Assigns value to HRef element of link element object
					linkElement.HRef = new FeedUri(dsFeed.Tables[0].Rows[0]["Link"].ToString());

					//Adds the link element of Atom 1.0 with the link element object
					atomObject.Links.Add(linkElement);

					//Assigns value to dateTime element
					dateElement.DateTime = 
						Convert.ToDateTime(
                            dsFeed.Tables[0].Rows[0]["Updated"].ToString(), 
                            System.Globalization.CultureInfo.CurrentCulture);

					//Assigns date element object to modified element of atom feed 1.0
					atomObject.Updated = dateElement;

					//Assigns value to the Author person object
					personElement.Name =
                        dsFeed.Tables[0].Rows[0]["Author"].ToString();

					//Assigns person value to Author element in Atom
					atomObject.Authors.Add(personElement);

					//New FeedUri object is annoymously created with
					//id value of datarow of DataSet object 
					//and stored at the id Property of Atom Feed 1.0
					FeedUri id
                        = new FeedUri(
                                dsFeed.Tables[0].Rows[0]["Id"].ToString());

					atomObject.Id = id;
				}
				
				//Loops through the atom entry table and stores the values in Atom 1.0
				for (int iEntryloop = 0;
						iEntryloop < dsEntry.Tables[0].Rows.Count;
						iEntryloop++)
				{
					//New Atom Entry 1.0 object is Annonymously created
					AtomEntry10 atomEntryObject = new AtomEntry10();

					//New content element object is assigned with the title value of entry element in datatable
					AtomContentConstruct titleElement
						= new AtomContentConstruct("Title", 
						dsEntry.Tables[0].Rows[iEntryloop]["Title"].ToString());

					//Title element object is assigned to 'Title' element of Atom entry 1.0
					atomEntryObject.Title = titleElement;
					
					//New linkElement object is declared
					AtomLink linkEntryElement = new AtomLink();
					
					//Link element 
					linkEntryElement.HRef 
                        = new FeedUri(dsEntry.Tables[0]
                        .Rows[iEntryloop]["Link"].ToString());

					//Assigns link element values to Atom Entry 1.0
					atomEntryObject.Links.Add(linkEntryElement);

					//Each entry gets a date object of its own
					dateElement = new AtomDateConstruct();
					//Assigns value to dateTime element
					dateElement.DateTime 
						= Convert.ToDateTime(
                        dsEntry.Tables[0].Rows[iEntryloop]["Updated"].ToString());

					//Assigns Updated elements in Atom Entry 1.0
					atomEntryObject.Updated = dateElement;
					
					//summary element is assigned with the summary column datarow value
					AtomContentConstruct summaryElement
						= new AtomContentConstruct("summary",
													dsEntry.Tables[0]
													.Rows[iEntryloop]["Summary"].ToString()
													);

					//Assigns summary element to atom entry 1.0 element
					atomEntryObject.Summary = summaryElement;

					//Id element object is declared 
					FeedUri id = new FeedUri(
                        dsEntry.Tables[0].Rows[iEntryloop]["Id"].ToString());

					//Assigns value to Id element in Atom Entry 1.0
					atomEntryObject.Id = id;

					//Atom Entry 1.0 object is added to the entries node in Atom Feed 1.0
					atomObject.Entries.Add(atomEntryObject);
				}
				
				//used to store the Atom Feed in the session sate so the the feed can be vewed.
				Session.Add("AtomFeed",atomObject);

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
				
				hlViewError.Text = stringManager.GetString("strBlank");

				hlViewError.NavigateUrl = stringManager.GetString("strBlank");

				lblError.Text = stringManager.GetString("strBlank");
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
			catch (Exception e)
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");

				lblMsg.Text =
					stringManager.GetString("strErrorCreating");
					
				Session["AtomFeed"] = null;

				hlViewError.Text = stringManager.GetString("strViewError");

				hlViewError.NavigateUrl = "#";

				lblError.Text = e.Message;

				throw;
			}
		}

		/// <summary>
		/// This method is called to save the Atom 0.3 version of the Feed and Entries
		/// from the type Datatable to the Feed
		/// </summary>
		/// <param name="dsFeed">DataSet object which has elements of Feed element in Atom.</param>
		/// <param name="dsEntry">DataSet object which has elements of Entry element in Atom.</param>
		private void saveAtom03(DataSet dsFeed, DataSet dsEntry)
		{
			try
			{
				//Declares object of type Atom 0.3, which is the version to which the datatable values are stored
				AtomFeed03 atomObject = new AtomFeed03();

				//Declares link element object
				AtomLink linkElement = new AtomLink(); 

				//Declared person element object
				AtomPersonConstruct personElement
                    = new AtomPersonConstruct();

				//Declared date element object
				AtomDateConstruct dateElement
                    = new AtomDateConstruct();

				//Loops through the Atom Feed values one by one and stores the details in to Atom 0.3 Object
				for (int iFeedLoop = 0; 
                    iFeedLoop < dsFeed.Tables[0].Rows.Count; 
                    iFeedLoop++)
				{
					//Declared content element object with the datarow value
					AtomContentConstruct titleElement
						= new AtomContentConstruct("Title",
												dsFeed.Tables[0].Rows[0]["Title"].ToString());

					//Assigns value to the  title element of atom
					atomObject.Title = titleElement;

					//Assigns value to HRef element of link element object
					linkElement.HRef =
                        new FeedUri(
                            dsFeed.Tables[0].Rows[0]["Link"].ToString());

					//Adds the link element of Atom 0.3 with the link element object
					atomObject.Links.Add(linkElement);

					//Assigns value to dateTime element
					dateElement.DateTime 
						= Convert.ToDateTime(
						dsFeed.Tables[0].Rows[0]["Updated"].ToString());

					//Assigns date element object to modified element of atom feed 0.3
					atomObject.Modified = dateElement;

					//Assigns value to the Author person object
					personElement.Name = 
						dsFeed.Tables[0].Rows[0]["Author"].ToString();

					//Assigns person value to Author element in Atom
					atomObject.Author = personElement;

					//New FeedUri object is annoymously created with
					//id value of datarow of DataSet object 
					//and stored at the id Property of Atom Feed 0.3
					FeedUri id 
                        = new FeedUri(
                        dsFeed.Tables[0].Rows[0]["Id"].ToString());

					atomObject.Id = id;
				}
				
				//Loops through the atom entry table and stores the values in Atom 0.3
				for (int iEntryloop = 0;
						iEntryloop < dsEntry.Tables[0].Rows.Count;
						iEntryloop++)
				{
					//New Atom Entry 0.3 object is Annonymously created
					AtomEntry03 atomEntryObject = new AtomEntry03();

					//New content element object is assigned with the 
					//datarow's title value
					AtomContentConstruct titleElement
						= new AtomContentConstruct(
                            "Title", 
						dsEntry.Tables[0].Rows[iEntryloop]["Title"].ToString());

					//Title element object is assigned to 'Title' element of Atom entry 0.3
					atomEntryObject.Title = titleElement;

					//New linkElement object is declared
					AtomLink linkEntryElement = new AtomLink();
					
					//Link element
					linkEntryElement.HRef
                        = new FeedUri(
                        dsEntry.Tables[0].Rows[iEntryloop]["Link"].ToString());

					//Assigns link element values to Atom Entry 0.3 element
					atomEntryObject.Links.Add(linkEntryElement);
					
					//Each entry gets a date object of its own
					dateElement = new AtomDateConstruct();
					//Assigns value to dateTime element
					dateElement.DateTime 
						= Convert.ToDateTime(
						dsEntry.Tables[0].Rows[iEntryloop]["Updated"].ToString());

					//Assigns Modified elements in Atom Entry 0.3
					atomEntryObject.Modified = dateElement;

					//Assigns value to dateTime element
					dateElement.DateTime 
						= Convert.ToDateTime(
						dsEntry.Tables[0].Rows[iEntryloop]["Updated"].ToString());
					
					//Assigns Issued elements in Atom Entry 0.3
					atomEntryObject.Issued = dateElement;

					//summary element is assigned with the summary column datarow value
					AtomContentConstruct summaryElement
						= new AtomContentConstruct("summary",
						dsEntry.Tables[0].Rows[iEntryloop]["Summary"].ToString()
						);

					//Assigns summary element to atom entry 0.3 element
					atomEntryObject.Summary = summaryElement;

					//Id element object is declared 
					FeedUri id = new FeedUri(dsEntry.Tables[0].Rows[iEntryloop]["Id"].ToString());
					
					//Assigns value to Id element in Atom Entry 0.3
					atomEntryObject.Id = id;

					//Atom Entry 0.3 object is added to the entries node in Atom Feed 0.3
					atomObject.Entries.Add(atomEntryObject);
				}
				
				//used to store the Atom Feed in the session sate so the the feed can be vewed.
				Session.Add("AtomFeed",atomObject);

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
	
				lblMsg.Text =
					stringManager.GetString("strBlank");
			}
			catch (InvalidLicenseException)
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");
				
				lblMsg.Text = 
					stringManager.GetString("strLicenseException");

				Session["AtomFeed"] = null;
			}
			catch 
			{
				lblCreated.Text = stringManager.GetString("strBlank");

				lblCreatedBottom.Text = stringManager.GetString("strBlank");

				hlOpenXML.Text = stringManager.GetString("strBlank");

				hlOpenXMLtop.Text = stringManager.GetString("strBlank");

				lblMsg.Text =
					stringManager.GetString("strErrorCreating");
					
				Session["AtomFeed"] = null;

				throw;
			}
		}
	}
}
