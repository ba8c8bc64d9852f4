/*
 * Loads an Atom feed, either from a fixed list entry or from a URL the user types, and shows it as
 * two three-column grids of element, attribute and value rows: one for feed-level data and one for
 * the first entry. btnLoad_Click loads the feed, picks the 0.3 or 1.0 path from its version, and
 * calls DisplayFeed03 or DisplayFeed10 first, then DisplayEntry03 or DisplayEntry10. The
 * DisplayFeed methods create a new DataTable and its columns in shared fields. insertDataRow
 * appends to that table, and the DisplayEntry methods clear it and refill it, so they depend on
 * the feed method having run first. Text values pass through XMLEncoding and dates through
 * ParseDate before they become rows. Load and display failures are caught and shown in the message
 * and error labels, and the grids are hidden.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Resources;
using System.Web;
using System.Web.UI.WebControls;
using License = Web20Tools.Licensing.License;
using Web20Tools.Feed.Atom;
using Web20Tools.ExceptionFramework;
namespace Samples.Atom
{
	/// <summary>
	/// Summary description for Protected.
	/// </summary>
	public class AtomProtected : System.Web.UI.Page
	{
   #region User interface components

		//creating instance of ResourceManager class for accessing .resx (resource) files
		ResourceManager stringManager = new ResourceManager("Samples.SamplesResource", 
			System.Reflection.Assembly.GetExecutingAssembly());

		protected System.Web.UI.HtmlControls.HtmlForm Form1;
		protected System.Web.UI.WebControls.RadioButton rdSelectUrl;
		protected System.Web.UI.WebControls.DropDownList ddlUrl;
		protected System.Web.UI.WebControls.Label lblDisableUser;
		protected System.Web.UI.WebControls.TextBox txtDisableUser;
		protected System.Web.UI.WebControls.Label lblDisablePass;
		protected System.Web.UI.WebControls.TextBox txtDisablePass;
		protected System.Web.UI.WebControls.RadioButton rdEnterUrl;
		protected System.Web.UI.WebControls.TextBox txtUrl;
		protected System.Web.UI.WebControls.Label lblUserName;
		protected System.Web.UI.WebControls.TextBox txtUserName;
		protected System.Web.UI.WebControls.Label lblPassword;
		protected System.Web.UI.WebControls.TextBox txtPassword;
		protected System.Web.UI.WebControls.Button btnLoad;
		protected System.Web.UI.WebControls.Label lblMsg;
		protected System.Web.UI.WebControls.Label lblFeed;
		protected System.Web.UI.WebControls.DataGrid dgAtomFeed;
		protected System.Web.UI.WebControls.Label lblEntry;
		protected System.Web.UI.WebControls.DataGrid dgEntry;
		protected System.Web.UI.WebControls.HyperLink hlViewError;
		protected System.Web.UI.WebControls.Label lblError;

		protected AtomFeed03 feed03;

		/// <summary>
		/// Column and table fields shared by the Display methods and insertDataRow. They are
		/// reassigned each time DisplayFeed03 or DisplayFeed10 runs, so rows always go into the
		/// table created most recently.
		/// </summary>
		private DataColumn colAttribute;
		private DataColumn colValue;
		private DataColumn colTag;
		/// <summary>
		/// Scratch row that insertDataRow reuses for each append. It holds no state between calls
		/// beyond the last row added.
		/// </summary>
		private DataRow dr;
		/// <summary>
		/// The one table that both grids are built from. The feed grid is bound to it before the
		/// entry method clears it and refills it with entry rows.
		/// </summary>
		private DataTable dtAtomFeeds;
	#endregion

		/// <summary>
		/// Sets up the page only on the first request. Postbacks go straight to the button handler
		/// with the controls left as they were.
		/// </summary>
		protected void Page_Load(object sender, System.EventArgs e)
		{
         // The setup runs only on the first request, so the URL is not added to the list again on
         // a postback if the list items are kept between requests.
         if(!IsPostBack)
         {
            // Fills the URL list first so that the select-URL radio button, checked next, has an
            // entry to load.
            fillURLs();
            rdSelectUrl.Checked = true;
            lblFeed.Text = stringManager.GetString("strBlank");
            lblEntry.Text = stringManager.GetString("strBlank");
            // Attaches client-side onclick handlers, so the URL controls toggle and the error text
            // shows in the browser without a postback.
            rdSelectUrl.Attributes.Add("OnClick" , "return EnableDisableURLControls();");
            rdEnterUrl.Attributes.Add("OnClick" , "return EnableDisableURLControls();");
            hlViewError.Attributes.Add("OnClick", "return ShowError();");
         }
		}
      /**
      <summary>
      This function is to display feeds of supported 0.3 version
      </summary>
      <param name="feed03">AtomFeed03 object</param>
      <returns>returns its associated DataTable as DataTable</returns>
      **/
      public DataTable DisplayFeed03(AtomFeed03 feed03)
      {
         // Starts a new table for each call, so rows from an earlier request are never mixed in.
         // The column fields are reset here because insertDataRow indexes rows by these exact
         // column objects.
         dtAtomFeeds = new DataTable();
         dtAtomFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture;
         // Type.GetType("System.String") resolves to the string type, so all three columns hold
         // plain text.
         colTag = new DataColumn("<b>Elements</b>", System.Type.GetType("System.String"));
         dtAtomFeeds.Columns.Add(colTag);

         colAttribute = new DataColumn("<b>Attributes</b>", System.Type.GetType("System.String"));
         dtAtomFeeds.Columns.Add(colAttribute);

         colValue = new DataColumn("<b>Value</b>", System.Type.GetType("System.String"));
         dtAtomFeeds.Columns.Add(colValue);

         // Rows with an empty element column and a filled attribute column show as attributes of
         // the element named above them. These first rows describe the feed root itself.
         insertDataRow("", "Version", "Atom 0.3");
         insertDataRow("", "xmlns", "http://purl.org/atom/ns#");
         // Only one extra namespace is shown. It comes from the feed's first additional element if
         // there is one; otherwise it comes from the first entry that has additional elements, and
         // the search stops at that entry even when its namespace URI is empty. The 0.3 label puts
         // a space after xmlns.
         if(feed03.AdditionalElements.Count > 0)
         {
            ScopedElement additionalElement = feed03.AdditionalElements[0];
            insertDataRow("", "xmlns " + additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri));
         }
         else
         {
            foreach(AtomEntry03 atomEntry03 in feed03.Entries)
            {
               if(atomEntry03.AdditionalElements.Count > 0)
               {
                  ScopedElement additionalElement = atomEntry03.AdditionalElements[0];
                  if(additionalElement.NamespaceUri.AbsoluteUri.Length == 0) 
                     break;
                  
                  insertDataRow("", "xmlns " + additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri));
                  break;
               }
            }

         }

         // Each optional value is shown only when it differs from the library default in
         // DefaultValues, so properties the feed never set add no rows.
         if(feed03.XmlLang != DefaultValues.Language)
         {
            insertDataRow("", "Xml Language", Utility.ParseLanguage(feed03.XmlLang));
         }

         // Title, Links, AdditionalElements and Entries are read here with no null check, so the
         // feed object must supply them.
         if(feed03.Title.Content.Length != 0)
         {
            insertDataRow("Title", "", XMLEncoding(feed03.Title.Content));
         }
            

         if(feed03.Title.Mode != DefaultValues.Mode)
         {
            insertDataRow("", "Mode", feed03.Title.Mode.ToString());
         }
            

         if(feed03.Title.Type != DefaultValues.MediaType)
         {
            insertDataRow("", "Type", Utility.ParseMediaType(feed03.Title.Type));
         }
            

         // Each link gives a heading row followed by attribute rows. Rel and Type are always
         // listed; Href is listed only when it is not the default URI, and Title only when it is
         // non-empty.
         foreach(AtomLink atomLink in feed03.Links)
         {
            insertDataRow("Link", "", "");
            insertDataRow("", "Rel", Utility.ParseRelationship(atomLink.Rel));
            insertDataRow("", "Type", Utility.ParseMediaType(atomLink.Type));
            if(atomLink.HRef != DefaultValues.FeedUri)
            {
               insertDataRow("", "Href", XMLEncoding(atomLink.HRef.AbsoluteUri));
            }


            if(atomLink.Title.Length != 0)
            {
               insertDataRow("", "Title", XMLEncoding(atomLink.Title));
            }
            
         }
  

         // A 0.3 feed carries one author object. When it is present, a heading row is added even
         // if its name, URL and email are all empty.
         if(feed03.Author != null)
         {
            insertDataRow("Author", "", "");

            if(feed03.Author.Name.Length != 0)
            {
               insertDataRow("", "Name", XMLEncoding(feed03.Author.Name));
            }
               

            if(feed03.Author.Url != DefaultValues.FeedUri)
            {
               insertDataRow("", "Url", XMLEncoding(feed03.Author.Url.AbsoluteUri));
            }
               

            if(feed03.Author.Email.Length != 0)
            {
               insertDataRow("", "Email", XMLEncoding(feed03.Author.Email));
            }
               
         }

         // Each contributor gets its own Contributor heading row, followed by whichever of name,
         // URL and email are set.
         if(feed03.Contributors != null)
         {
            foreach(AtomPersonConstruct atomPersonConstruct in feed03.Contributors)
            {
               insertDataRow("Contributor", "", "");
               if(atomPersonConstruct.Name.Length != 0)
               {
                  insertDataRow("", "Name", XMLEncoding(atomPersonConstruct.Name));
               }
                  

               if(atomPersonConstruct.Url != DefaultValues.FeedUri)
               {
                  insertDataRow("", "Url", XMLEncoding(atomPersonConstruct.Url.AbsoluteUri));
               }
                  

               if(atomPersonConstruct.Email.Length != 0)
               {
                  insertDataRow("", "Email", XMLEncoding(atomPersonConstruct.Email));
               }
                  
            }
         }

         // The feed Id is listed only when it differs from the default URI.
         if(feed03.Id != DefaultValues.FeedUri)
         {
            insertDataRow("Id", "", XMLEncoding(feed03.Id.AbsoluteUri));
         }

         if(feed03.Copyright != null)
         {
            if(feed03.Copyright.Content.Length != 0)
            {
               insertDataRow("Copyright", "", XMLEncoding(feed03.Copyright.Content));
            }
               

            if(feed03.Copyright.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", feed03.Copyright.Mode.ToString());
            }
         }

         if(feed03.Info != null)
         {
            insertDataRow("Info", "", XMLEncoding(feed03.Info.Content));
            if(feed03.Info.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", feed03.Info.Mode.ToString());
            }

            if(feed03.Info.Type != DefaultValues.MediaType)
            {
               insertDataRow("", "Type", Utility.ParseMediaType(feed03.Info.Type));
            }
            
         }

         // Dates are turned into ISO-style text with an offset suffix by ParseDate.
         if(feed03.Modified != null)
         {
            insertDataRow("Modified", "", ParseDate(feed03.Modified));
         }
            
         if(feed03.Tagline != null)
         {
            if(feed03.Tagline.Content.Length != 0)
            {
               insertDataRow("TagLine", "", XMLEncoding(feed03.Tagline.Content));
            }
               
            if(feed03.Tagline.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", feed03.Tagline.Mode.ToString());
            }
               
            if(feed03.Tagline.Type != DefaultValues.MediaType)
            {
               insertDataRow("", "Type", Utility.ParseMediaType(feed03.Tagline.Type));
            }
               
         }
         // Returns the table held in the shared field; the later DisplayEntry03 call clears and
         // reuses this same object.
         return dtAtomFeeds;
      }
      /**
      <summary>
      This function is to display feeds of supported 1.0 version
      </summary>
      <param name="feed10">AtomFeed10 object</param>
      <returns>returns its associated DataTable as DataTable</returns>
      **/
      public DataTable DisplayFeed10(AtomFeed10 feed10)
      {
         // Same table setup as DisplayFeed03. The 1.0 path then lists the language before the
         // namespace and adds categories, multiple authors, icon, logo, rights, updated and
         // subtitle.
         dtAtomFeeds = new DataTable();
         dtAtomFeeds.Locale = System.Globalization.CultureInfo.InvariantCulture;
         colTag = new DataColumn("<b>Elements</b>", System.Type.GetType("System.String"));
         dtAtomFeeds.Columns.Add(colTag);

         colAttribute = new DataColumn("<b>Attributes</b>", System.Type.GetType("System.String"));
         dtAtomFeeds.Columns.Add(colAttribute);

         colValue = new DataColumn("<b>Value</b>", System.Type.GetType("System.String"));
         dtAtomFeeds.Columns.Add(colValue);

         insertDataRow("", "Version", "Atom 1.0");
         insertDataRow("", "xmlns", "http://www.w3.org/2005/Atom");
         if(feed10.XmlLang != DefaultValues.Language)
         {
            insertDataRow("", "Xml Language", Utility.ParseLanguage(feed10.XmlLang));
         }
             
         // Same single-namespace search as the 0.3 path, but the label here uses a colon, as in an
         // XML namespace declaration.
         if(feed10.AdditionalElements.Count > 0)
         {
            ScopedElement additionalElement = feed10.AdditionalElements[0];
            insertDataRow("", "xmlns " + additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri));
         }
         else
         {
            foreach(AtomEntry10 atomEntry10 in feed10.Entries)
            {
               if(atomEntry10.AdditionalElements.Count > 0)
               {
                  ScopedElement additionalElement = atomEntry10.AdditionalElements[0];
                  if(additionalElement.NamespaceUri.AbsoluteUri.Length == 0) 
                     break;

                  insertDataRow("", "xmlns:" + additionalElement.NamespacePrefix, XMLEncoding(additionalElement.NamespaceUri.AbsoluteUri));
                  break;
               }
            }

         }

         if(feed10.Title.Content.Length != 0)
         {
            insertDataRow("Title", "", XMLEncoding(feed10.Title.Content));
         }
            
         if(feed10.Title.Type != DefaultValues.MediaType)
         {
            insertDataRow("", "Type", Utility.ParseMediaType(feed10.Title.Type));
         }
            

         if(feed10.Title.Mode != DefaultValues.Mode)
         {
            insertDataRow("", "Mode", feed10.Title.Mode.ToString());
         }

         // Every category lists Term, Label and Scheme without checking whether they are empty.
         // Scheme's AbsoluteUri is read directly, so each category must carry a Scheme.
         if(feed10.Categories != null)
         {
            foreach(AtomCategoryConstruct atomCategory in feed10.Categories)
            {
               insertDataRow("Category", "", "");
               insertDataRow("", "Term", XMLEncoding(atomCategory.Term));
               insertDataRow("", "Label", XMLEncoding(atomCategory.Label));
               insertDataRow("", "Scheme", XMLEncoding(atomCategory.Scheme.AbsoluteUri));
            }
         }

         if(feed10.Links != null)
         {
            foreach(AtomLink atomLink in feed10.Links)
            {
               insertDataRow("Link", "", "");
               insertDataRow("", "Rel", Utility.ParseRelationship(atomLink.Rel));
               insertDataRow("", "Type", Utility.ParseMediaType(atomLink.Type));
               if(atomLink.HRef != DefaultValues.FeedUri)
               {
                  insertDataRow("", "Href", XMLEncoding(atomLink.HRef.AbsoluteUri));
               }
                  

               // HrefLang and Length appear only in 1.0 links. A Length of -1 means it is absent,
               // so a link with Length 0 still gets a Length row reading 0.
               if(atomLink.HrefLang != DefaultValues.Language)
               {
                  insertDataRow("", "HrefLang", Utility.ParseLanguage(atomLink.HrefLang));
               }
                  

               if(atomLink.Length != -1)
               {
                  insertDataRow("", "Length", atomLink.Length.ToString());
               }
                  

               if(atomLink.Title.Length != 0)
               {
                  insertDataRow("", "Title", XMLEncoding(atomLink.Title));
               }
                  
            }
         }

         if(feed10.Authors != null)
         {
            foreach(AtomPersonConstruct atomPersonConstruct in feed10.Authors)
            {

               insertDataRow("Author", "", "");
               if(atomPersonConstruct.Name.Length != 0)
               {
                  insertDataRow("", "Name", XMLEncoding(atomPersonConstruct.Name));
               }

               if(atomPersonConstruct.Uri != DefaultValues.FeedUri)
               {
                  insertDataRow("", "Uri", XMLEncoding(atomPersonConstruct.Uri.AbsoluteUri));
               }

               // Both branches add the same Email row, so in effect any non-empty email gives one
               // row. For example, 50 characters takes the first branch, 10 characters the second,
               // and 0 characters neither.
               if(atomPersonConstruct.Email.Length >= 45)
               {
                  insertDataRow("", "Email", XMLEncoding(atomPersonConstruct.Email));
               }
               else if(atomPersonConstruct.Email.Length != 0)
               {
                  insertDataRow("", "Email", XMLEncoding(atomPersonConstruct.Email));
               }
                  
            }
         }

         // Contributors are listed like authors, each under its own heading row.
         if(feed10.Contributors != null)
         {
            foreach(AtomPersonConstruct atomPersonConstruct in feed10.Contributors)
            {
               insertDataRow("Contributor", "", "");
               if(atomPersonConstruct.Name.Length != 0)
               {
                  insertDataRow("", "Name", XMLEncoding(atomPersonConstruct.Name));
               }

               if(atomPersonConstruct.Uri != DefaultValues.FeedUri)
               {
                  insertDataRow("", "Uri", XMLEncoding(atomPersonConstruct.Uri.AbsoluteUri));
               }

               if(atomPersonConstruct.Email.Length != 0)
               {
                  insertDataRow("", "Email", XMLEncoding(atomPersonConstruct.Email));
               }
                  
            }
         }

         if(feed10.Id != DefaultValues.FeedUri)
         {
            insertDataRow("Id", "", XMLEncoding(feed10.Id.AbsoluteUri));
         }
	
         // Icon and Logo are skipped both when the object is absent and when its content is empty.
         if(feed10.Icon != null  &&  feed10.Icon.Content.Length !=0)
         {
            insertDataRow("Icon", "", XMLEncoding(feed10.Icon.Content));
         }
            

         if(feed10.Logo != null  &&  feed10.Logo.Content.Length != 0)
         {
            insertDataRow("Logo", "", XMLEncoding(feed10.Logo.Content));
         }
            

         // Rights lists its content, mode and type rows independently, each only when set.
         if(feed10.Rights != null)
         {
            if(feed10.Rights.Content.Length != 0)
            {
               insertDataRow("Rights", "", XMLEncoding(feed10.Rights.Content));
            }
               

            if(feed10.Rights.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", feed10.Rights.Mode.ToString());
            }
               

            if(feed10.Rights.Type != DefaultValues.MediaType)
            {
               insertDataRow("", "Type", Utility.ParseMediaType(feed10.Rights.Type));
            }
               
         }

         // Updated and Subtitle mirror the 0.3 Modified and Tagline handling.
         if(feed10.Updated != null)
         {
            insertDataRow("Updated", "", ParseDate(feed10.Updated));
         }
            

         if(feed10.Subtitle != null)
         {
            if(feed10.Subtitle.Content.Length != 0)
            {
               insertDataRow("SubTitle", "", XMLEncoding(feed10.Subtitle.Content));
            }
               

            if(feed10.Subtitle.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", feed10.Subtitle.Mode.ToString());
            }

            if(feed10.Subtitle.Type != DefaultValues.MediaType)
            {
               insertDataRow("", "Type", Utility.ParseMediaType(feed10.Subtitle.Type));
            }
               
         }
         // Returns the shared table; DisplayEntry10 later clears it and fills it with entry rows.
         return dtAtomFeeds;
      }
      /**
      <summary>
      This function is to display entries of supported 0.3 version
      </summary>
      <param name="feed03">AtomFeed03 object</param>
      <returns>returns its associated DataTable as DataTable</returns>
      **/
      private DataTable DisplayEntry03(AtomFeed03 feed03)
      {
         // Clear removes only the rows and keeps the columns DisplayFeed03 created, so this method
         // must run after DisplayFeed03 in the same request. Calling it alone would act on a table
         // field that was never set.
         dtAtomFeeds.Clear();
         // The loop body ends in an unconditional break, so only the first entry is shown. A feed
         // with no entries returns an empty table.
         foreach(AtomEntry03 atomEntry03 in feed03.Entries)
         {
            // Title must be present on every entry, since its Content is read without a null
            // check.
            if(atomEntry03.Title.Content.Length != 0)
            {
               insertDataRow("Title", "",  XMLEncoding(atomEntry03.Title.Content));
            }
              

            if(atomEntry03.Title.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", atomEntry03.Title.Mode.ToString());
            }
                  

            if(atomEntry03.Title.Type != DefaultValues.MediaType)
            {
               insertDataRow("", "Type", Utility.ParseMediaType(atomEntry03.Title.Type));
            }
          
            // The 0.3 entry path null-checks Links, while the feed and 1.0 entry paths iterate
            // Links directly.
            if(atomEntry03.Links != null) 
            {
               foreach(AtomLink atomLink in atomEntry03.Links)
               {
                  insertDataRow("Link", "", "");
                  insertDataRow("", "Rel", Utility.ParseRelationship(atomLink.Rel));
                  insertDataRow("", "Type", Utility.ParseMediaType(atomLink.Type));
                  if(atomLink.HRef != DefaultValues.FeedUri)
                  {
                     insertDataRow("", "Href", XMLEncoding(atomLink.HRef.AbsoluteUri));
                  }

                  if(atomLink.Title.Length != 0)
                  {
                     insertDataRow("", "Title", XMLEncoding(atomLink.Title));
                  }
               }
            }
                  

            // One author per 0.3 entry. The heading row is always added, and name, URL and email
            // follow only when set.
            if(atomEntry03.Author != null)
            {
               insertDataRow("Author", "", "");
               if(atomEntry03.Author.Name.Length != 0)
               {
                  insertDataRow("", "Name", XMLEncoding(atomEntry03.Author.Name));
               }

               if(atomEntry03.Author.Uri != DefaultValues.FeedUri)
               {
                  insertDataRow("", "Url", XMLEncoding(atomEntry03.Author.Url.AbsoluteUri));
               }  
               
               if(atomEntry03.Author.Email.Length != 0)
               {
                  insertDataRow("", "Email", XMLEncoding(atomEntry03.Author.Email));
               }
            }

            if(atomEntry03.Contributors != null)
            {
               foreach(AtomPersonConstruct atomPersonConstruct in atomEntry03.Contributors)
               {
                  insertDataRow("Contribute", "", "");
                  if(atomPersonConstruct.Name.Length != 0)
                  {
                     insertDataRow("", "Name", XMLEncoding(atomPersonConstruct.Name));
                  } 
                  
                  if(atomPersonConstruct.Url != DefaultValues.FeedUri)
                  {
                     insertDataRow("", "Url", XMLEncoding(atomPersonConstruct.Url.AbsoluteUri));
                  }
                     

                  if(atomPersonConstruct.Email.Length != 0)
                  {
                     insertDataRow("", "Email", XMLEncoding(atomPersonConstruct.Email));
                  }
                     
               }
            }
                  

            // The Id needs both a non-default value and a non-empty absolute URI before a row is
            // added.
            if(atomEntry03.Id != DefaultValues.FeedUri)
            {
               if(atomEntry03.Id.AbsoluteUri.Length != 0)
               {
                  insertDataRow("Id", "", XMLEncoding(atomEntry03.Id.AbsoluteUri));
               }
            }
                  

            // Modified, Issued and Created are independent 0.3 dates; each missing one adds no
            // row.
            if(atomEntry03.Modified != null)
            {
               insertDataRow("Modified", "", ParseDate(atomEntry03.Modified));
            }

            if(atomEntry03.Issued != null)
            {
               insertDataRow("Issued", "", ParseDate(atomEntry03.Issued));
            }
      

            if(atomEntry03.Created != null)
            {
               insertDataRow("Created", "", ParseDate(atomEntry03.Created));
            }
      
          
            if(atomEntry03.Summary != null)
            {
               // Summary, Contents and the other text fields go through XMLEncoding, which decodes
               // entities once before encoding for HTML.
               if(atomEntry03.Summary.Content.Length != 0)
               {
                  insertDataRow("Summary", "", XMLEncoding(atomEntry03.Summary.Content));
               }
                     

               if(atomEntry03.Summary.Type != DefaultValues.MediaType)
               {
                  insertDataRow("", "Type", Utility.ParseMediaType(atomEntry03.Summary.Type));
               }
                  

               if(atomEntry03.Summary.Mode != DefaultValues.Mode)
               {
                  insertDataRow("", "Mode", atomEntry03.Summary.Mode.ToString());
               }
                  
            }

            // A 0.3 entry can carry several content elements. Each one adds a Content row even
            // when its text is empty, followed by optional type and mode rows.
            if(atomEntry03.Contents != null)
            {
               foreach(AtomContent atomContent in atomEntry03.Contents)
               {
                  insertDataRow("Content", "", XMLEncoding(atomContent.Content));
                  if(atomContent.Type != DefaultValues.MediaType)
                  {
                     insertDataRow("", "Type", Utility.ParseMediaType(atomContent.Type));
                  }
                        
                  if(atomContent.Mode != DefaultValues.Mode)
                  {
                     insertDataRow("", "Mode",  atomContent.Mode.ToString());
                  }
               }
            }
                 

            // Extension elements are shown as prefix:localname attributes, and only when both the
            // prefix and the content are non-empty. The prefix goes through XMLEncoding, but the
            // local name is only HTML-encoded.
            if(atomEntry03.AdditionalElements != null)
            {
               foreach(ScopedElement additionalElement in atomEntry03.AdditionalElements)
               {
                  if(additionalElement.NamespacePrefix.Length != 0  &&  additionalElement.Content.Length != 0)
                  {
                     insertDataRow("", XMLEncoding(additionalElement.NamespacePrefix) + ":" + HttpUtility.HtmlEncode(additionalElement.LocalName), XMLEncoding(additionalElement.Content));
                  }
               }

            }
            // Ends the loop after the first entry has been written.
            break;
         }
         return dtAtomFeeds;
      }
      /**
      <summary>
      This function is to display entries of supported 1.0 version
      </summary>
      <param name="feed10">AtomFeed10 object</param>
      <returns>returns its associated DataTable as DataTable</returns>
      **/
      private DataTable DisplayEntry10(AtomFeed10 feed10)
      {
         // Like DisplayEntry03, this relies on the columns that DisplayFeed10 created and only
         // clears the rows.
         dtAtomFeeds.Clear();
         foreach(AtomEntry10 atomEntry10 in feed10.Entries)
         {
            if(atomEntry10.Title.Content.Length != 0)
            {
               insertDataRow("Title", "", XMLEncoding(atomEntry10.Title.Content));
            }
              

            if(atomEntry10.Title.Mode != DefaultValues.Mode)
            {
               insertDataRow("", "Mode", atomEntry10.Title.Mode.ToString());
            }
                  

            if(atomEntry10.Title.Type != DefaultValues.MediaType)
            {
               insertDataRow("", "Type", Utility.ParseMediaType(atomEntry10.Title.Type));
            }
          
            // Links are iterated with no null check here, so every 1.0 entry must supply a links
            // collection.
            foreach(AtomLink atomLink in atomEntry10.Links)
            {
               insertDataRow("Link", "", "");
               insertDataRow("", "Rel", Utility.ParseRelationship(atomLink.Rel));
               insertDataRow("", "Type", Utility.ParseMediaType(atomLink.Type));
               if(atomLink.HRef != DefaultValues.FeedUri)
               {
                  insertDataRow("", "Href", XMLEncoding(atomLink.HRef.AbsoluteUri));
               }
                  

               if(atomLink.Title.Length != 0)
               {
                  insertDataRow("", "Title", XMLEncoding(atomLink.Title));
               }
                  
               // As in the feed path, -1 marks an absent length, so 0 still produces a row.
               if(atomLink.Length != -1)
               {
                  insertDataRow("", "Length", atomLink.Length.ToString());
               }
                  

               if(atomLink.HrefLang != DefaultValues.Language)
               {
                  insertDataRow("", "Launguage", Utility.ParseLanguage(atomLink.HrefLang));
               }
               
            }

            // Term and Label are HTML-encoded directly, without the entity decoding XMLEncoding
            // does first. So text that already holds an entity is escaped once more: the text with
            // an encoded ampersand shows the entity literally.
            if(atomEntry10.Categories != null)
            {
               foreach(AtomCategoryConstruct atomCategoryConstruct in atomEntry10.Categories)
               {
                  insertDataRow("Category", "", "");
                  if(atomCategoryConstruct.Term.Length != 0)
                  {
                     insertDataRow("", "Term", HttpUtility.HtmlEncode(atomCategoryConstruct.Term));
                  }
                     

                  if(atomCategoryConstruct.Scheme != DefaultValues.FeedUri)
                  {
                     insertDataRow("", "Scheme", XMLEncoding(atomCategoryConstruct.Scheme.AbsoluteUri));
                  }
                     
            
                  if(atomCategoryConstruct.Label.Length != 0)
                  {
                     insertDataRow("", "Label", HttpUtility.HtmlEncode(atomCategoryConstruct.Label));
                  }
                     
               }
            }

            // Each author gets a heading row plus name, URI and email rows when these are set.
            // Name and email use XMLEncoding, while the contributor name below is only
            // HTML-encoded.
            if(atomEntry10.Authors != null)
            {
               foreach(AtomPersonConstruct atomAuthor in atomEntry10.Authors)
               {
                  insertDataRow("Author", "", "");
                  if(atomAuthor.Name.Length != 0)
                  {
                     insertDataRow("", "Name", XMLEncoding(atomAuthor.Name));
                  }
                        
                  if(atomAuthor.Uri != DefaultValues.FeedUri)
                  {
                     insertDataRow("", "Uri", XMLEncoding(atomAuthor.Uri.AbsoluteUri));
                  } 
                        
                  if(atomAuthor.Email.Length != 0)
                  {
                     insertDataRow("", "Email", XMLEncoding(atomAuthor.Email));
                  }
               }
            }
                  

            if(atomEntry10.Contributors != null)
            {
               foreach(AtomPersonConstruct atomContributor in atomEntry10.Contributors)
               {
                  insertDataRow("Contribute", "", "");
                  if(atomContributor.Name.Length != 0)
                  {
                     insertDataRow("", "Name", HttpUtility.HtmlEncode(atomContributor.Name));
                  }
                     
                  if(atomContributor.Uri != DefaultValues.FeedUri)
                  {
                     insertDataRow("", "Url", XMLEncoding(atomContributor.Uri.AbsoluteUri));
                  }
                  
                  if(atomContributor.Email.Length != 0)
                  {
                     insertDataRow("", "Email", XMLEncoding(atomContributor.Email));
                  }
                  
               }
            }

            if(atomEntry10.Updated != null)
            {
               insertDataRow("Updated", "", ParseDate(atomEntry10.Updated));
            }
                  

            // The Id row needs both a non-default Id and a non-empty absolute URI.
            if(atomEntry10.Id != DefaultValues.FeedUri)
            {
               if(atomEntry10.Id.AbsoluteUri.Length != 0)
               {
                  insertDataRow("Id", "", XMLEncoding(atomEntry10.Id.AbsoluteUri));
               }
            }
                  

            if (atomEntry10.Published != null)
            {
               insertDataRow("Published", "", ParseDate(atomEntry10.Published));
            }

            // The Summary row is added even when the summary text is empty, as long as the object
            // exists.
            if(atomEntry10.Summary != null)
            {
               insertDataRow("Summary", "", XMLEncoding(atomEntry10.Summary.Content));
               if(atomEntry10.Summary.Type != DefaultValues.MediaType)
               {
                  insertDataRow("", "Type", Utility.ParseMediaType(atomEntry10.Summary.Type));
               }
                     
               if(atomEntry10.Summary.Mode != DefaultValues.Mode)
               {
                  insertDataRow("", "Mode", atomEntry10.Summary.Mode.ToString());
               }
            }

            // Content is read without a null check, so each 1.0 entry must carry a content object.
            // Rows are added only when its text is non-empty.
            if(atomEntry10.Content.Content.Length != 0)
            {
               insertDataRow("Content", "", XMLEncoding(atomEntry10.Content.Content));
               if(atomEntry10.Content.Type != DefaultValues.MediaType)
               {
                  insertDataRow("", "Type", Utility.ParseMediaType(atomEntry10.Content.Type));
               }
               
               if(atomEntry10.Content.Mode != DefaultValues.Mode)
               {
                  insertDataRow("", "Mode", atomEntry10.Content.Mode.ToString());
               }
            }
                  
            // Rights shows only its content here; mode and type are not listed at entry level.
            if (atomEntry10.Rights != null  &&  atomEntry10.Rights.Content.Length != 0)
            {
               insertDataRow("Rights", "", XMLEncoding(atomEntry10.Rights.Content));
            }
                  

            // Source is iterated as a collection, and each item gets a Source heading row with its
            // Id, Rights, Title and Updated rows under it.
            if(atomEntry10.Source != null)
            {
               foreach(AtomSourceConstruct atomSource in atomEntry10.Source)
               {
                  insertDataRow("Source", "", "");
                  if(atomSource.Id != DefaultValues.FeedUri  &&  atomSource.Id.AbsoluteUri.Length != 0)
                  {
                     insertDataRow("", "Id", XMLEncoding(atomSource.Id.AbsoluteUri));
                  }
                        
                  if(atomSource.Rights.Length != 0)
                  {
                     insertDataRow("", "Rights", HttpUtility.HtmlEncode(atomSource.Rights));
                  }
                           
                  if(atomSource.Title.Length != 0)
                  {
                     insertDataRow("", "Title", XMLEncoding(atomSource.Title));
                  }
                     
                  if(atomSource.Updated.DateTime.ToString() != null)
                  {
                     insertDataRow("", "Updated", ParseDate(atomSource.Updated));
                  }
               }
            }
                  
            // Each extension element with a prefix and non-empty content becomes two rows: the
            // prefix in the element column with the local name as the value, then the content
            // alone in the element column. Both branches build the same pair, so content of 60 and
            // of 10 characters are shown alike, and empty content adds nothing.
            if(atomEntry10.AdditionalElements != null)
            {
               foreach(ScopedElement additionalElement in atomEntry10.AdditionalElements)
               {
                  if(additionalElement.NamespacePrefix.Length != 0)
                  {
                     if(additionalElement.Content.Length > 45)
                     {
                        insertDataRow(XMLEncoding(additionalElement.NamespacePrefix) , "", HttpUtility.HtmlEncode(additionalElement.LocalName));
                        insertDataRow(XMLEncoding(additionalElement.Content), "", "");
                     }
                     else if(additionalElement.Content.Length != 0)
                     {
                        insertDataRow(XMLEncoding(additionalElement.NamespacePrefix) , "", HttpUtility.HtmlEncode(additionalElement.LocalName));
                        insertDataRow(XMLEncoding(additionalElement.Content), "", "");
                     }
                  }
               }

            }
            // As in the 0.3 path, only the first entry is rendered.
            break;
         }
         return dtAtomFeeds;
      }

		#region Web Form Designer generated code
		/// <summary>
		/// Wires the grid ItemCreated handlers during Init, before the later stages in which grid
		/// items are bound or rebuilt.
		/// </summary>
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// The base call raises the page's Init event after the handlers are attached.
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
         this.dgAtomFeed.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgAtomFeed_ItemCreated);
         this.dgEntry.ItemCreated += new System.Web.UI.WebControls.DataGridItemEventHandler(this.dgEntry_ItemCreated);
		}
      #endregion

      #region User-defined events handlers

      /// <summary>
      /// Styles only data rows (Item and AlternatingItem); header and footer rows keep their
      /// default look. The three cell indexes match the three table columns, and the widths add up
      /// to 15 + 15 + 70 = 100 percent.
      /// </summary>
      private void dgAtomFeed_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
      {
         // Cells[2] exists because every row from insertDataRow has exactly three columns. A table
         // with fewer columns would make these index accesses fail.
         if ((e.Item.ItemType == ListItemType.Item) ||(e.Item.ItemType == ListItemType.AlternatingItem))  
         {
            e.Item.Cells[0].Width = Unit.Percentage(15);
            e.Item.Cells[0].BackColor = System.Drawing.Color.Cornsilk;

            e.Item.Cells[1].Width = Unit.Percentage(15);
            e.Item.Cells[1].ForeColor = System.Drawing.Color.Blue;
 
            e.Item.Cells[2].Width = Unit.Percentage(70);
            e.Item.Cells[2].ForeColor = System.Drawing.Color.Red;
         }
      }

      /// <summary>
      /// Same styling as the feed grid, so both tables look alike.
      /// </summary>
      private void dgEntry_ItemCreated(object sender, System.Web.UI.WebControls.DataGridItemEventArgs e)
      {
         if ((e.Item.ItemType == ListItemType.Item) ||(e.Item.ItemType == ListItemType.AlternatingItem))  
         {
            e.Item.Cells[0].Width = Unit.Percentage(15);
            e.Item.Cells[0].BackColor = System.Drawing.Color.Cornsilk;

            e.Item.Cells[1].Width = Unit.Percentage(15);
            e.Item.Cells[1].ForeColor = System.Drawing.Color.Blue;
 
            e.Item.Cells[2].Width = Unit.Percentage(70);
            e.Item.Cells[2].ForeColor = System.Drawing.Color.Red;
         }
      }
   #endregion

   #region Private routines

      /**
      <summary>
      To parses UtcOffset by AtomDateConstruct into string
      </summary>
      <param name="dtDate">AtomDateConstruct object that include UtcOffset propery</param>
      <returns>parsed date with UtcOffset as string object</returns>
      **/
      private string ParseDate(AtomDateConstruct dtDate)
      {
         // Builds the date text from the sortable "s" pattern, which yields the same
         // yyyy-MM-ddTHH:mm:ss form whatever culture the format provider has, and then appends the
         // UTC offset.
         System.IFormatProvider format = System.Globalization.CultureInfo.CurrentCulture;

         string strUtcOffset = "";
         string strSign = "";
         //When UTC offset is zero value we substitute zero with string "Z"
         if(dtDate.UtcOffset == DefaultValues.UtcOffset)
         {
            strUtcOffset = "Z";
         }
         else
         {
            // Drops the last three characters of the offset text, which removes a trailing seconds
            // part. For example, 05:30:00 becomes 05:30 and -05:00:00 becomes -05:00. An offset
            // text shorter than three characters would make Substring throw.
            strUtcOffset =
               dtDate.UtcOffset.ToString().Substring(0, dtDate.UtcOffset.ToString().Length - 3);

            strSign = "+";
            // A negative offset already begins with its minus sign, so no plus is prepended. A
            // date with offset text 05:30:00 ends up as, for example, 2005-07-31T12:29:29+05:30.
            if (strUtcOffset[0].Equals('-'))
            {
               strSign = string.Empty;
            }
         }

         string strDateTime = dtDate.DateTime.ToString("s", format);
         return string.Format(format, 
            "{0}{1}{2}", strDateTime, strSign, strUtcOffset);
      }
      /**
      <summary>
      To insert data into corrsponding DataTable structure
      In this function as named it inserts strTag,strAttribute and stValue into dtAtomFeeds
      </summary>
      <param name="strTag">String object including feeds element</param>
      <param name="strAttribute">String object including feeds attribute</param>
      <param name="strValue">String object</param>
      **/
      private void insertDataRow(string strTag, string strAttribute, string strValue)
      {
         // Appends to the table the last DisplayFeed call created, using the column objects stored
         // alongside it. Calling this before either DisplayFeed method has run leaves the table
         // field unset.
         dr = dtAtomFeeds.NewRow();
         dr[colTag] = strTag;
         dr[colAttribute] = strAttribute;
         dr[colValue] = strValue;
         dtAtomFeeds.Rows.Add(dr);
      }
      /**
      <summary>
      To fill URLs into DropDownList
      In this function we fill the URLs into DropDownlist control located in top svtion of our sample page
      </summary>
      **/
      private void fillURLs()
      {
         // Adds a single entry whose display text and value are the same URL; btnLoad_Click loads
         // ddlUrl.SelectedValue.
         ddlUrl.Items.Add(new ListItem("http://test.feedhost.example/samples/atom/Protected/atom10.xml","http://test.feedhost.example/samples/atom/Protected/atom10.xml"));
      }
      /// <summary>
      /// Decodes five common entities, strips CR and LF, trims, and then HTML-encodes the result so
      /// the text renders literally in the grid. Decoding happens once: the ampersand entity is
      /// replaced last, so an encoded ampersand followed by lt; becomes the text of the lt entity,
      /// not a less-than sign. Line breaks are removed without a space, so a line ending followed
      /// by b joins as ab.
      /// </summary>
      private string XMLEncoding(string stitle)
      {
         // A StringBuilder built from a null string starts empty, so a null title comes back as an
         // empty string.
         StringBuilder sbEncodeString = new StringBuilder(stitle);
         sbEncodeString.Replace("&apos;","'").Replace("&quot;","\"").Replace("&lt;","<").Replace("&gt;",">").Replace("\n","").Replace("\r","").Replace("&amp;","&");
         stitle = sbEncodeString.ToString().Trim();
         return HttpUtility.HtmlEncode(stitle);
      }

   #endregion

	  #region Web Event handlers

      /// <summary>
      /// Loads the licence and then the feed, fills both grids, resets the error display, and
      /// scrolls to the grids. Any failure instead hides the grids and shows a message and the
      /// error text.
      /// </summary>
      protected void btnLoad_Click(object sender, System.EventArgs e)
      {
         // If neither radio button is checked, atomFeed stays null. Reading its Version then
         // throws, and the general catch shows that message.
         AtomFeed atomFeed = null; 
         try
         {
            //Loading  License
            License.LoadLicense();

            //Loading the Selected url in feed reading with proper Username and Password
            if(rdSelectUrl.Checked == true)
            {
               // The listed URL is always loaded with credentials fixed in the code, whatever is
               // typed in the credential boxes.
               atomFeed = AtomFeed.Load(ddlUrl.SelectedValue , 
                  "feedreader", "YOUR_FEED_PASSWORD");
               //Enables the url dropdownlist box 
               ddlUrl.Enabled = true;

               //Disables  the  url textbox
               txtUrl.Enabled = false;
               //Initializes url textbox value 
               txtUrl.Text = stringManager.GetString("strHttp");
            }//Loading the URL which is entered by the user
            else if(rdEnterUrl.Checked == true)
            {
               //Validating the entered Url with proper Username and password
               if(!(txtUrl.Text.ToUpper().StartsWith("http://".ToUpper())) && !(txtUrl.Text.ToUpper().StartsWith("https://".ToUpper())))
               {
                  txtUrl.Text = "http://" + txtUrl.Text;
               }
               // Credentials are sent only when both the user name and the password are filled in;
               // if either is empty, the feed is loaded anonymously.
               if(txtUserName.Text.Length == 0 || txtPassword.Text.Length == 0)
               {
                     atomFeed = AtomFeed.Load(txtUrl.Text);
               }
               else
               {
                     atomFeed = AtomFeed.Load(txtUrl.Text , txtUserName.Text , txtPassword.Text);
               }
                  //Disables the dropdownlist control
               ddlUrl.Enabled = false;
                  //Enables the url textbox control
               txtUrl.Enabled = true;
            }

            // The feed is cast to the concrete type that matches its reported version before being
            // passed to the version-specific display methods.
            switch(atomFeed.Version)
            {
               case AtomVersion.Atom03:
               {
                  // The feed grid must be bound before DisplayEntry03 runs, because that method
                  // clears and refills the same table object the feed grid was given.
                  dgAtomFeed.DataSource = DisplayFeed03 ((AtomFeed03)atomFeed);
                  dgAtomFeed.DataBind();
                  dgEntry.DataSource = DisplayEntry03 ((AtomFeed03)atomFeed);
                  dgEntry.DataBind();
                  break;
               }
               case AtomVersion.Atom10:
               {
                  // Same order for 1.0: bind the feed grid first, then reuse the table for
                  // entries.
                  dgAtomFeed.DataSource = DisplayFeed10 ((AtomFeed10)atomFeed);
                  dgAtomFeed.DataBind();
                  dgEntry.DataSource = DisplayEntry10 ((AtomFeed10)atomFeed);
                  dgEntry.DataBind();
                  break;
               }
            }

            //Setting grid titles
            lblFeed.Text = stringManager.GetString("strFeedGridTitle");
            // Titles are set only after binding succeeds, so a failure leaves them blank through
            // the catch blocks.
            lblEntry.Text = stringManager.GetString("strEntryGridTitle");
            
            //Setting visible properties of the data grids
            dgAtomFeed.Visible = true;
            dgEntry.Visible = true;

            //Clearing labels
            lblMsg.Text = stringManager.GetString("strBlank");
            // Clears any error link and text left over from an earlier failed load.
            hlViewError.Text = stringManager.GetString("strBlank");
            hlViewError.NavigateUrl = stringManager.GetString("strBlank");
            lblError.Text = stringManager.GetString("strBlank");

            //Moving to the grids bookmark
            Response.Write("<script language=javascript>window.navigate('#bm');</script>");
         }
         catch (AtomReaderException err)
         {
            // Licence failures reported by the reader are recognised by comparing the exception
            // message with a resource string, so a change to either text changes which message is
            // shown.
            if(err.Message == stringManager.GetString("strUnlicensed"))
            {
               lblMsg.Text = stringManager.GetString("strLicenseException");
            }
            else
            {
               lblMsg.Text = stringManager.GetString("strErrorReading");
            }
            lblFeed.Text = stringManager.GetString("strBlank");
            lblEntry.Text = stringManager.GetString("strBlank");
            dgAtomFeed.Visible = false;
            dgEntry.Visible = false;
            hlViewError.Text = stringManager.GetString("strViewError");
            hlViewError.NavigateUrl =  "#";
            // The raw error text is HTML-encoded before it is shown, because reader messages may
            // contain markup characters.
            lblError.Text = HttpUtility.HtmlEncode(err.Message);
         }
         catch (InvalidLicenseException ex)
         {
            // The catches are ordered from specific to general, so licence exceptions are handled
            // here before the final Exception catch can take them.
            lblMsg.Text = stringManager.GetString("strLicenseException");
            lblFeed.Text = stringManager.GetString("strBlank");
            lblEntry.Text = stringManager.GetString("strBlank");
            dgAtomFeed.Visible = false;
            dgEntry.Visible = false;
            hlViewError.Text = stringManager.GetString("strViewError");
            hlViewError.NavigateUrl =  "#";
            lblError.Text = ex.Message;
         }
         catch(InvalidLicenseInfoException licEx)
         {
            // Bad licence details get their own message; the grid and label reset matches the
            // other catches.
            lblMsg.Text = stringManager.GetString("strInvalidLicenseInfo");
            lblFeed.Text = stringManager.GetString("strBlank");
            lblEntry.Text = stringManager.GetString("strBlank");
            dgAtomFeed.Visible = false;
            dgEntry.Visible = false;
            hlViewError.Text = stringManager.GetString("strViewError");
            hlViewError.NavigateUrl =  "#";
            lblError.Text = licEx.Message;
         }
         catch (Exception exp)
         {
            // Any other failure, including a null feed or a network error, shows its own encoded
            // message, hides both grids, and enables the view-error link.
            lblMsg.Text = HttpUtility.HtmlEncode(exp.Message);
            lblFeed.Text = stringManager.GetString("strBlank");
            lblEntry.Text = stringManager.GetString("strBlank");
            dgAtomFeed.Visible = false;
            dgEntry.Visible = false;
            hlViewError.Text = stringManager.GetString("strViewError");
            hlViewError.NavigateUrl =  "#";
            lblError.Text = HttpUtility.HtmlEncode(exp.Message);
         }
      }
      #endregion

   }
}
