/*
 * Turns a parsed Atom 1.0 feed into an indented plain-text report, one labelled line per field.
 * DisplayFeed10 writes the feed-level fields into the shared builder strData and then calls
 * DisplayEntry10, which appends one block per entry to that same builder. Every text value goes
 * through XMLEncoding, and most are cut to a fixed number of characters with "..." added. Dates
 * are formatted by ParseDate. Optional fields are skipped when they equal the matching
 * DefaultValues constant, are null or are empty.
 */
using System;
using Web20Tools.Feed.Atom;

namespace AtomConvert
{
	/// <summary>
	/// Keeps its output in the instance field strData, so calls to DisplayFeed10 on one instance
	/// must not overlap.
	/// </summary>
	public class Atom10
	{
		/// <summary>
		/// Most characters of a value that are shown before "..." is added. The test is strictly
		/// greater than, so a value of exactly 45 characters is shown whole.
		/// </summary>
		const int range=45;

		#region Atom 1.0

		/// <summary>
		/// Created anew by each DisplayFeed10 call and appended to by DisplayEntry10, so
		/// DisplayEntry10 works only after DisplayFeed10 has set it.
		/// </summary>
		System.Text.StringBuilder strData;

		/// <summary>
		/// Writes the sections in a fixed order: header, namespace, title, categories, links,
		/// authors, contributors, id, icon, logo, rights, updated and subtitle. It then adds the
		/// entries and returns the whole builder as one string.
		/// </summary>
		public string DisplayFeed10(AtomFeed10 feed10)
		{
			strData=new System.Text.StringBuilder();
			strData.Append("Feed    "+Environment.NewLine);  
			strData.Append(" Version\t: Atom 1.0"+Environment.NewLine);
			strData.Append(" xmlns\t\t: http://www.w3.org/2005/Atom"+Environment.NewLine);

			// The language line is written only when it differs from the default language.
			if(feed10.XmlLang!=DefaultValues.Language)
				strData.Append(" Xml Language\t: "+Utility.ParseLanguage(feed10.XmlLang)+Environment.NewLine); 

			// Shows at most one extra namespace. The feed's own first extra element wins, and
			// entries are searched only when the feed has none.
			if(feed10.AdditionalElements.Count>0)
			{
				ScopedElement scope=feed10.AdditionalElements[0];
				// At feed level the prefix is followed by two tabs, while the entry-level branch
				// below uses one.
				if(scope.NamespaceUri.AbsoluteUri.Length>range)
					strData.Append(" xmlns:"+scope.NamespacePrefix+"\t\t: "+XMLEncoding(scope.NamespaceUri.AbsoluteUri.Substring(0,range))+"...");
				else
					strData.Append(" xmlns:"+scope.NamespacePrefix+"\t\t: "+XMLEncoding(scope.NamespaceUri.AbsoluteUri));
				strData.Append(Environment.NewLine); 
			}
			else
			{
				foreach(AtomEntry10 entry in feed10.Entries)
				{
					// The first entry that has extra elements supplies the namespace, and the
					// break stops the search there. If its URI is empty, only a blank line is
					// added.
					if(entry.AdditionalElements.Count>0)
					{
						ScopedElement scope=entry.AdditionalElements[0];
						if(scope.NamespaceUri.AbsoluteUri.Length>range)
							strData.Append(" xmlns:"+scope.NamespacePrefix+"\t: "+XMLEncoding(scope.NamespaceUri.AbsoluteUri.Substring(0,range))+"...");
						else if(scope.NamespaceUri.AbsoluteUri.Length>0)
							strData.Append(" xmlns:"+scope.NamespacePrefix+"\t: "+XMLEncoding(scope.NamespaceUri.AbsoluteUri));
						strData.Append(Environment.NewLine); 
						//Take only first entry
						break; 
					}
				}
			}

			// Cutting happens before XMLEncoding, so the count is of raw characters. An entity
			// such as "&amp;" can be split by the cut and then is not decoded. A 60-character
			// title shows its first 45 characters plus "...".
			if(feed10.Title.Content.Length>range)
				strData.Append("   Title\t: "+XMLEncoding(feed10.Title.Content.Substring(0,range))+"..."+Environment.NewLine);
			else if(feed10.Title.Content.Length!=0)
				strData.Append("   Title\t: "+XMLEncoding(feed10.Title.Content)+Environment.NewLine);
			// Type and Mode lines appear only when they differ from their defaults.
			if(feed10.Title.Type!=DefaultValues.MediaType)
				strData.Append("\tType\t: "+Utility.ParseMediaType(feed10.Title.Type)+Environment.NewLine);
			if(feed10.Title.Mode!=DefaultValues.Mode)
				strData.Append("\tMode\t: "+feed10.Title.Mode+Environment.NewLine);
			
			// Term, label and scheme are each written for every category, even when empty, unlike
			// the entry-level categories.
			if(feed10.Categories!=null)
			{
				foreach(AtomCategoryConstruct cat in feed10.Categories)
				{
					strData.Append("   Category     "+Environment.NewLine);
					if(cat.Term.Length>range)
						strData.Append("\tTerm\t: "+XMLEncoding(cat.Term.Substring(0,range))+"..."+Environment.NewLine);
					else 
						strData.Append("\tTerm\t: "+XMLEncoding(cat.Term)+Environment.NewLine);
					if(cat.Label.Length>range)
						strData.Append("\tLabel\t: "+XMLEncoding(cat.Label.Substring(0,range))+"..."+Environment.NewLine);
					else
						strData.Append("\tLabel\t: "+XMLEncoding(cat.Label)+Environment.NewLine);
					if(cat.Scheme.AbsoluteUri.Length>range)
						strData.Append("\tScheme\t: "+XMLEncoding(cat.Scheme.AbsoluteUri.Substring(0,range))+"..."+Environment.NewLine);
					else
						strData.Append("\tScheme\t: "+XMLEncoding(cat.Scheme.AbsoluteUri)+Environment.NewLine);
				}
			}
			if(feed10.Links!=null)
			{
				foreach(AtomLink link in feed10.Links)
				{
					// Each field here starts with a newline rather than ending with one, so the
					// newline at the end of the loop closes the last field of the block.
					strData.Append("   Link  ");
					strData.Append(Environment.NewLine+"\tRel\t: "+Utility.ParseRelationship(link.Rel));
					strData.Append(Environment.NewLine+"\tType\t: "+Utility.ParseMediaType(link.Type));
					// An href equal to DefaultValues.FeedUri counts as not set and gets no line.
					// The same test is used for person URIs and ids below.
					if(link.HRef!=DefaultValues.FeedUri)
					{
						if(link.HRef.AbsoluteUri.Length>range)
							strData.Append(Environment.NewLine+"\tHref\t: "+XMLEncoding(link.HRef.AbsoluteUri.Substring(0,range))+"...");
						else
							strData.Append(Environment.NewLine+"\tHref\t: "+XMLEncoding(link.HRef.AbsoluteUri));							
					}

					if(link.HrefLang!=DefaultValues.Language)
						strData.Append(Environment.NewLine+"\tHrefLang: "+Utility.ParseLanguage(link.HrefLang));
	
					// A length of -1 marks a link with no length.
					if(link.Length!=-1)
						strData.Append(Environment.NewLine+"\tLength\t: "+link.Length);

					if(link.Title.Length>range)
						strData.Append(Environment.NewLine+"\tTitle\t: "+XMLEncoding(link.Title.Substring(0,range))+"...");
					else if(link.Title.Length!=0)
						strData.Append(Environment.NewLine+"\tTitle\t: "+XMLEncoding(link.Title));
					strData.Append(Environment.NewLine);						
				}
			}
				// A name or email line is written only when that value is non-empty. A long name
				// is cut at 45 characters.
				if(feed10.Authors!=null)
			{
				foreach(AtomPersonConstruct pers in feed10.Authors)
				{
					strData.Append("   Author      "+Environment.NewLine);
					if(pers.Name.Length>range)
						strData.Append("\tName\t: "+XMLEncoding(pers.Name.Substring(0,range))+"..."+Environment.NewLine);
					else if(pers.Name.Length!=0)
						strData.Append("\tName\t: "+XMLEncoding(pers.Name)+Environment.NewLine);
					if(pers.Uri!=DefaultValues.FeedUri)
					{
						if(pers.Uri.AbsoluteUri.Length>range)
							strData.Append("\tUri\t: "+XMLEncoding(pers.Uri.AbsoluteUri.Substring(0,range))+"..."+Environment.NewLine);						
						else
							strData.Append("\tUri\t: "+XMLEncoding(pers.Uri.AbsoluteUri)+Environment.NewLine);						
					}

					if(pers.Email.Length>range)
						strData.Append("\tEmail\t: "+XMLEncoding(pers.Email.Substring(0,range))+"..."+Environment.NewLine);
					else if(pers.Email.Length!=0)
						strData.Append("\tEmail\t: "+XMLEncoding(pers.Email)+Environment.NewLine);
				}
			}
				// Uses the same rules as the authors block.
				if(feed10.Contributors!=null)
				{
					foreach(AtomPersonConstruct pers in feed10.Contributors)
					{
						strData.Append("   Contributor   ");
						strData.Append(Environment.NewLine);
						if(pers.Name.Length>range)
							strData.Append("\tName\t: "+XMLEncoding(pers.Name.Substring(0,range))+"..."+Environment.NewLine);
						else if(pers.Name.Length!=0)
							strData.Append("\tName\t: "+XMLEncoding(pers.Name)+Environment.NewLine);
						if(pers.Uri!=DefaultValues.FeedUri)
						{
							if(pers.Uri.AbsoluteUri.Length>range)
							{
								strData.Append("\tUri\t: "+XMLEncoding(pers.Uri.AbsoluteUri.Substring(0,range))+"...");
								strData.Append(Environment.NewLine);
							}
							else
							{
								strData.Append("\tUri\t: "+XMLEncoding(pers.Uri.AbsoluteUri));
								strData.Append(Environment.NewLine);
							}
						}
						if(pers.Email.Length>range)
							strData.Append("\tEmail\t: "+XMLEncoding(pers.Email.Substring(0,range))+"..."+Environment.NewLine);
						else if(pers.Email.Length!=0)
							strData.Append("\tEmail\t: "+XMLEncoding(pers.Email)+Environment.NewLine);

					}
				}

				if(feed10.Id!=DefaultValues.FeedUri)
				{
					if(feed10.Id.AbsoluteUri.Length>range)
						strData.Append("   Id\t\t: "+XMLEncoding(feed10.Id.AbsoluteUri.Substring(0,range))+"...");
					else
						strData.Append("   Id\t\t: "+XMLEncoding(feed10.Id.AbsoluteUri));
					strData.Append(Environment.NewLine);
				}

				// An empty icon writes nothing at all, whereas an empty logo, rights or subtitle
				// still leaves a blank line.
				if(feed10.Icon!=null)
				{
					if(feed10.Icon.Content.Length>range)
					{
						strData.Append("   Icon\t\t: "+ XMLEncoding(feed10.Icon.Content.Substring(0,range))+"...");
						strData.Append(Environment.NewLine);
					}
					else if(feed10.Icon.Content.Length!=0)
						strData.Append("   Icon\t\t: "+ XMLEncoding(feed10.Icon.Content) +Environment.NewLine);
				}

				if(feed10.Logo!=null)
				{
					if(feed10.Logo.Content.Length>range)
						strData.Append("   Logo\t\t: "+XMLEncoding(feed10.Logo.Content.Substring(0,range))+"...");
					else if(feed10.Logo.Content.Length!=0)
						strData.Append("   Logo\t\t: "+XMLEncoding(feed10.Logo.Content));
				// This newline is written whatever the logo content is, so an empty logo leaves a
				// blank line.
				strData.Append(Environment.NewLine);
				}

				if(feed10.Rights!=null)
				{
					if(feed10.Rights.Content.Length>range)
						strData.Append("   Rights\t: "+ XMLEncoding(feed10.Rights.Content.Substring(0,range))+"...");
					else if(feed10.Rights.Content.Length!=0)
					strData.Append("   Rights\t: "+ XMLEncoding(feed10.Rights.Content));
					strData.Append(Environment.NewLine);
					
					// Mode and Type are written after the rights text, each only when it differs
					// from its default.
					if(feed10.Rights.Mode!=DefaultValues.Mode)
					{
						strData.Append("\tMode\t: "+feed10.Rights.Mode);
						strData.Append(Environment.NewLine);
					}
					if(feed10.Rights.Type!=DefaultValues.MediaType)
					{
						strData.Append("\tType\t: "+Utility.ParseMediaType(feed10.Rights.Type));
						strData.Append(Environment.NewLine);
					}
				}
				
				if(feed10.Updated!=null)
				{
					// ParseDate gives the sortable date with a "Z" or signed offset suffix.
					strData.Append("   Updated\t: "+ParseDate(feed10.Updated));
					strData.Append(Environment.NewLine);
				}

				if(feed10.Subtitle!=null)
				{
					if(feed10.Subtitle.Content.Length>range)
						strData.Append("   SubTitle\t: "+XMLEncoding(feed10.Subtitle.Content.Substring(0,range))+"...");
					else if(feed10.Subtitle.Content.Length!=0)
						strData.Append("   SubTitle\t: "+ XMLEncoding(feed10.Subtitle.Content));
					strData.Append(Environment.NewLine);

					if(feed10.Subtitle.Mode!=DefaultValues.Mode)
					{
						strData.Append("\tMode\t: "+feed10.Subtitle.Mode+Environment.NewLine);
					}
					if(feed10.Subtitle.Type!=DefaultValues.MediaType)
					{
						strData.Append("\tType\t: "+Utility.ParseMediaType(feed10.Subtitle.Type)+Environment.NewLine);
					}
				}
				// Entries go into the same builder, so this must run before ToString.
				DisplayEntry10(feed10);
				
			return strData.ToString();
		}
		

		/// <summary>
		/// Appends one block per entry of feed10 to strData, with a blank line before the first
		/// block and after each block. It returns nothing, and its output is read by DisplayFeed10.
		/// </summary>
		private void DisplayEntry10(AtomFeed10 feed10)
		{
			
			strData.Append(Environment.NewLine);

			/// iterate all entry info
			foreach(AtomEntry10 entry in feed10.Entries)
			{
				strData.Append("Entry  ");
				strData.Append(Environment.NewLine);
				// Entry titles, link hrefs and author names are cut at 50 characters, not range.
				// For example, a 55-character title shows 50 characters plus "...".
				if(entry.Title.Content.Length>50)
					strData.Append("   Title\t: "+XMLEncoding(entry.Title.Content.Substring(0,50))+"...");
				else if(entry.Title.Content.Length!=0)
					strData.Append("   Title\t: "+XMLEncoding(entry.Title.Content));
				// Written even when the title is empty, which gives a blank line.
				strData.Append(Environment.NewLine);
				if(entry.Title.Mode!=DefaultValues.Mode)
				{
					strData.Append("\tMode\t: "+entry.Title.Mode);
					strData.Append(Environment.NewLine);
				}
				if(entry.Title.Type!=DefaultValues.MediaType)
				{
					strData.Append("\tType\t: "+Utility.ParseMediaType(entry.Title.Type));
					strData.Append(Environment.NewLine);
				}
				
				// Unlike the feed-level links, each line here ends with its own newline.
				foreach(AtomLink link in entry.Links)
				{
					strData.Append("   Link     ");
					strData.Append(Environment.NewLine);
					strData.Append("\tRel\t: "+ Utility.ParseRelationship(link.Rel) +Environment.NewLine);
					strData.Append("\tType\t: "+ Utility.ParseMediaType(link.Type) +Environment.NewLine);
					if(link.HRef!=DefaultValues.FeedUri)
					{
						if(link.HRef.AbsoluteUri.Length>50)
							strData.Append("\tHref\t: "+XMLEncoding(link.HRef.AbsoluteUri.Substring(0,50))+"..."+Environment.NewLine);
						else
							strData.Append("\tHref\t: "+XMLEncoding(link.HRef.AbsoluteUri) +Environment.NewLine);
					
					}
					if(link.Title.Length>range)
						strData.Append("\tTitle\t: "+XMLEncoding(link.Title.Substring(0,range))+"..."+Environment.NewLine);
					else if(link.Title.Length>0)
						strData.Append("\tTitle\t: "+XMLEncoding(link.Title)+Environment.NewLine);
					if(link.Length!=-1)
						strData.Append("\tLength\t: "+link.Length+Environment.NewLine);

					if(link.HrefLang!=DefaultValues.Language)
						strData.Append("\tLaunguage : "+ Utility.ParseLanguage(link.HrefLang)+Environment.NewLine);
				}
				
				if(entry.Categories!=null)
				{
					foreach(AtomCategoryConstruct cat in entry.Categories)
					{
						strData.Append("   Category       "+Environment.NewLine);
						// Term and label are shown only when non-empty. They are copied without
						// XMLEncoding or cutting, so entities and line breaks stay as they are.
						if(cat.Term.Length!=0)
							strData.Append("\tTerm\t: "+ cat.Term +Environment.NewLine);

						// The scheme is skipped when it equals the default URI.
						if(cat.Scheme!=DefaultValues.FeedUri)
						{
							if(cat.Scheme.AbsoluteUri.Length>range)
								strData.Append("\tScheme\t: "+XMLEncoding(cat.Scheme.AbsoluteUri.Substring(0,range))+"..."+Environment.NewLine);								
							else
								strData.Append("\tScheme\t: "+XMLEncoding(cat.Scheme.AbsoluteUri)+Environment.NewLine);	
						}
						if(cat.Label.Length!=0)
							strData.Append("\tLabel\t: "+cat.Label+Environment.NewLine);
					}
				}
		
				if(entry.Authors!=null)
				{
					foreach(AtomPersonConstruct person in entry.Authors)
					{
						strData.Append("   Author  "+Environment.NewLine);
						// The 50-character limit applies to the name only. URI and email use
						// range.
						if(person.Name.Length>50)
							strData.Append("\tName\t: "+XMLEncoding(person.Name.Substring(0,50))+"..."+Environment.NewLine);
						else if(person.Name.Length!=0)
							strData.Append("\tName\t: "+XMLEncoding(person.Name)+Environment.NewLine);

						if(person.Uri!=DefaultValues.FeedUri)
						{
							if(person.Uri.AbsoluteUri.Length>range)
								strData.Append("\tUri\t: "+XMLEncoding(person.Uri.AbsoluteUri.Substring(0,range))+"..."+Environment.NewLine);
							else
								strData.Append("\tUri\t: "+XMLEncoding(person.Uri.AbsoluteUri)+Environment.NewLine);
						}
						if(person.Email.Length>range)
							strData.Append("\tEmail\t: "+XMLEncoding(person.Email.Substring(0,range))+"..."+Environment.NewLine);
						else if(person.Email.Length!=0)
							strData.Append("\tEmail\t: "+XMLEncoding(person.Email)+Environment.NewLine);

					}
				}
			
				if(entry.Contributors!=null)
				{
					foreach(AtomPersonConstruct person in entry.Contributors)
					{
						strData.Append("   Contribute   "+Environment.NewLine);
						// The contributor name is neither cut nor passed through XMLEncoding.
						if(person.Name.Length!=0)
							strData.Append("\tName\t: "+person.Name+Environment.NewLine);
						if(person.Uri!=DefaultValues.FeedUri)
						{
							if(person.Uri.AbsoluteUri.Length>range)
								strData.Append("\tUrl\t: "+XMLEncoding(person.Uri.AbsoluteUri.Substring(0,range))+"..."+Environment.NewLine);
							else
								strData.Append("\tUrl\t: "+XMLEncoding(person.Uri.AbsoluteUri)+Environment.NewLine);
						}
						if(person.Email.Length>range)
						{
							strData.Append("\tEmail\t: "+XMLEncoding(person.Email.Substring(0,range))+"...");
							strData.Append(Environment.NewLine);
						}
						else if(person.Email.Length!=0)
							strData.Append("\tEmail\t: "+XMLEncoding(person.Email)+Environment.NewLine);

					}
				}
					if(entry.Updated!=null)
					{
						strData.Append("   Updated\t: "+ParseDate(entry.Updated));
						strData.Append(Environment.NewLine);
					}

					// The id is skipped both when it equals the default and when its text is
					// empty.
					if(entry.Id!=DefaultValues.FeedUri)
					{
						if(entry.Id.AbsoluteUri.Length>range)
						{
							strData.Append("   Id\t\t: "+XMLEncoding(entry.Id.AbsoluteUri.Substring(0,range))+"...");
							strData.Append(Environment.NewLine);
						}
						else if(entry.Id.AbsoluteUri.Length!=0)
						{
							strData.Append("   Id\t\t: "+XMLEncoding(entry.Id.AbsoluteUri));
							strData.Append(Environment.NewLine);
						}
					}	
					
					if(entry.Published!=null)
					{
						strData.Append("   Published\t: "+ParseDate(entry.Published));
						strData.Append(Environment.NewLine);
					}

					// The summary line is written even when its content is empty. The Type and
					// Mode lines start with a newline, so the final newline closes whichever line
					// came last.
					if(entry.Summary!=null)
					{
						if(entry.Summary.Content.Length>range)						
							strData.Append("   Summary\t: "+XMLEncoding(entry.Summary.Content.Substring(0,range))+"...");
						else 
							strData.Append("   Summary\t: "+XMLEncoding(entry.Summary.Content));
						if(entry.Summary.Type!=DefaultValues.MediaType)
							strData.Append(Environment.NewLine+"\tType\t: "+Utility.ParseMediaType(entry.Summary.Type));
						if(entry.Summary.Mode!=DefaultValues.Mode)
							strData.Append(Environment.NewLine+"\tMode\t: "+entry.Summary.Mode);
						strData.Append(Environment.NewLine);
					}
					
					// Empty content drops the whole block, including its Type and Mode lines.
					if(entry.Content.Content.Length!=0)
					{
						if(entry.Content.Content.Length>range)
							strData.Append("   Content\t: "+XMLEncoding(entry.Content.Content.Substring(0,range))+"...");
						else
							strData.Append("   Content\t: "+XMLEncoding(entry.Content.Content));
						strData.Append(Environment.NewLine);

						if(entry.Content.Type!=DefaultValues.MediaType)
						{
							strData.Append("\tType\t: "+Utility.ParseMediaType(entry.Content.Type));
							strData.Append(Environment.NewLine);
						}
						if(entry.Content.Mode!=DefaultValues.Mode)
						{
							strData.Append("\tMode\t: "+entry.Content.Mode);
							strData.Append(Environment.NewLine);
						}
					}
				
					if(entry.Rights!=null)
					{
						if(entry.Rights.Content.Length>range)
							strData.Append("   Rights\t: "+XMLEncoding(entry.Rights.Content.Substring(0,range))+"...");
						else if(entry.Rights.Content.Length!=0)
							strData.Append("   Rights\t: "+ XMLEncoding(entry.Rights.Content));
						strData.Append(Environment.NewLine);
					}
	                    
					// Each source's rights text is shown uncut and unencoded. Its Updated line is
					// always written, with no check against a default.
					if(entry.Source!=null)
					{
						foreach(AtomSourceConstruct source in entry.Source)
						{
							strData.Append("   Source\t");
							strData.Append(Environment.NewLine);
							if(source.Id!=DefaultValues.FeedUri)
							{
								if(source.Id.AbsoluteUri.Length>range)
								{
									strData.Append("\tId\t: "+XMLEncoding(source.Id.AbsoluteUri.Substring(0,range))+"...");
									strData.Append(Environment.NewLine);
								}
								else if(source.Id.AbsoluteUri.Length!=0)
								{
									strData.Append("\tId\t: "+XMLEncoding(source.Id.AbsoluteUri));
									strData.Append(Environment.NewLine);
								}
							}
							if(source.Rights.Length!=0)
							{
								strData.Append("\tRights\t: "+source.Rights);
								strData.Append(Environment.NewLine);
							}
							
							if(source.Title.Length>range)
							{
								strData.Append("\tTitle\t: "+XMLEncoding(source.Title.Substring(0,range))+"...");
								strData.Append(Environment.NewLine);
							}
							else if(source.Title.Length!=0) 
							{
								strData.Append("\tTitle\t: "+XMLEncoding(source.Title));
								strData.Append(Environment.NewLine);
							}

							strData.Append("\tUpdated\t: "+ParseDate(source.Updated));
							strData.Append(Environment.NewLine);

						}
					}

					// Only elements with both a non-empty prefix and non-empty content are shown.
					// The prefix goes through XMLEncoding, but LocalName is used as is.
					if(entry.AdditionalElements!=null)
					{
						foreach(ScopedElement element in entry.AdditionalElements)
						{
							if(element.NamespacePrefix.Length!=0)
							{
								if(element.Content.Length>range)
								{
									strData.Append("   "+XMLEncoding(element.NamespacePrefix)+":"
										+element.LocalName+"\t: "
										+XMLEncoding(element.Content.Substring(0,range))+"..."+Environment.NewLine);
								}
								else if( element.Content.Length!=0)
								{
									strData.Append("   "+XMLEncoding(element.NamespacePrefix)+":"
										+element.LocalName+"\t: "
										+XMLEncoding(element.Content)+Environment.NewLine);
								}
							}
						}
					}
				
					// Leaves a blank line between entry blocks.
					strData.Append(Environment.NewLine);
			}
		}

		/// <summary>
		/// Builds the date text from the "s" sortable pattern of the date in the current culture,
		/// followed by a time-zone suffix.
		/// </summary>
		private string ParseDate(AtomDateConstruct dtDate)
		{
			System.IFormatProvider ipformatprovider=System.Globalization.CultureInfo.CurrentCulture;
			String strUtcOffset="";
			String symbol="";
			// An offset equal to the default is written as "Z".
			if(dtDate.UtcOffset==DefaultValues.UtcOffset)
				strUtcOffset="Z";
			else
			{
				
				// Drops the last three characters of the offset's string form. For example,
				// "05:30:00" becomes "05:30" and the result ends "+05:30", while "-08:00:00"
				// becomes "-08:00".
				strUtcOffset=dtDate.UtcOffset.ToString().Substring(0,
					dtDate.UtcOffset.ToString().Length-3);
				symbol="+";
				// A negative offset already carries its own minus sign, so no "+" is added.
				if(strUtcOffset[0].Equals('-'))
					symbol=string.Empty;
			}
			// The "s" format gives the pattern yyyy-MM-ddTHH:mm:ss with no offset, which is why
			// the suffix is added separately.
			String strdate=dtDate.DateTime.ToString("s",ipformatprovider);			
			return string.Format(ipformatprovider,"{0}{1}{2}",
				strdate,symbol,strUtcOffset);
		}
		#endregion Atom 1.0

		/// <summary>
		/// Despite its name, this turns the five entity references back into their characters and
		/// removes every carriage return and line feed. For example, "  a &amp;lt;b&amp;gt;\r\n"
		/// becomes "a &lt;b&gt;".
		/// </summary>
		private string XMLEncoding(string stitle)
		{	
			System.Text.StringBuilder sbEncodeString=new System.Text.StringBuilder(stitle);
			// "&amp;" is replaced last, so no later pattern can match text it produced: "&amp;lt;"
			// ends as "&lt;", not "<".
			sbEncodeString.Replace("&apos;","'").Replace("&quot;","\"")
				.Replace("&lt;","<").Replace("&gt;",">").Replace("&amp;","&").Replace("\n","").Replace("\r","");
			// Trim removes leading and trailing white space left after the line breaks are
			// removed.
			return sbEncodeString.ToString().Trim();
		}
	}
}
