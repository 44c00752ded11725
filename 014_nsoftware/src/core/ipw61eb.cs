/*
 * Parses a WebDAV multistatus XML reply as an ipw61d4 subclass and writes the results into the
 * ipw61az object it was given. b3 and b4 receive element starts and ends and drive a state
 * machine: 0 outside, 1 in DAV:multistatus, 2 in DAV:response, 3 in DAV:propstat and 4 in
 * DAV:prop. depth counts elements being skipped or, in state 4, elements nested inside a property.
 * Text passed to b7 and b8 lands in whichever buffer currentText points at, and b2 copies each
 * character into propertyXml and responseXml while they are open. When webdav.@as is true, five
 * standard properties are collected per propstat and reported through j9. Otherwise each property
 * becomes its own entry, and each response's XML goes to hr.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61eb : ipw61d4
	{
		/*
		 *	Private Members
		 */

		/* WebDAV class. */
		private ipw61az webdav;
		/* Parser State Vars */
		private int depth = 0;
		/// <summary>
		/// Only 0 to 4 are ever assigned; see the overview for their meaning.
		/// </summary>
		private int state = 0;
		/// <summary>
		/// Holds -1 when no propstat is open. Otherwise it is the index of the first property entry
		/// added under the current propstat.
		/// </summary>
		private int firstPropIndex = -1;
		/// <summary>
		/// attrNames and attrValues stay aligned; b5 and b6 always change both at the same
		/// position.
		/// </summary>
		private ipw61o attrNames = new ipw61o();
		private ipw61o attrValues = new ipw61o();
		/* buffers for the text being parsed */
		private j2cs.ipw61r currentText;
		/// <summary>
		/// propertyXml and responseXml are null except while a property or a response is being
		/// captured.
		/// </summary>
		private j2cs.ipw61r propertyXml;
		private j2cs.ipw61r responseXml;
		/* query response string buffers */
		private j2cs.ipw61r hrefText = new j2cs.ipw61r();
		private j2cs.ipw61r statusText = new j2cs.ipw61r();
		private j2cs.ipw61r descriptionText = new j2cs.ipw61r();
		private j2cs.ipw61r displayNameText = new j2cs.ipw61r();
		private j2cs.ipw61r languageText = new j2cs.ipw61r();
		private j2cs.ipw61r lengthText = new j2cs.ipw61r();
		private j2cs.ipw61r typeText = new j2cs.ipw61r();
		private j2cs.ipw61r modifiedText = new j2cs.ipw61r();

		/*
		 *	Main
		 */

		internal ipw61eb(ipw61az webdav, System.Object sender)
			: base(null, sender)
		{
			// The parser keeps this reference and reads and writes webdav's entries throughout the
			// parse.
			this.webdav = webdav;
			ch(false);
			ci(true);
		}

		/*
		 * Overriden Methods
		 */
		protected internal override void b2(char ch)
		{
			// Every character the base passes through b2 is copied into both capture buffers while
			// they exist, before base.b2 runs.
			if (propertyXml != null)
			{
				propertyXml.a(ch);
			}
			if (responseXml != null)
			{
				responseXml.a(ch);
			}
			base.b2(ch);
		}

		/*
		 * Private Methods
		 */
		private ipw61s BuildAttributes()
		{
			// Locally held attributes come first, each written as a space, name, equals sign and
			// quoted value; a pair that throws is silently skipped. The base's attributes follow,
			// read with 1-based indexes up to et().
			j2cs.ipw61r tmpstr = new j2cs.ipw61r();
			for (int ctr = 0; ctr < attrNames.g(); ctr++)
			{
				try
				{
					tmpstr.i(" ");
					tmpstr.i(ipw61s.c((ipw61s)attrNames.b(ctr)));
					tmpstr.i("=\"");
					tmpstr.i(ipw61s.c((ipw61s)attrValues.b(ctr)));
					tmpstr.i("\"");
				}
				catch(Exception e2)
				{
				}
			}
			for (int ctr = 1; ctr <= et(); ctr++)
			{
				tmpstr.i(" ");
				tmpstr.i(ipw61s.c(cv(ctr)));
				tmpstr.i("=\"");
				tmpstr.i(ipw61s.c(cw(ctr)));
				tmpstr.i("\"");
			}
			ipw61s retVal = tmpstr.g();
			return retVal;
		}

		public override void b3(ipw61s namespaceUri, ipw61s localName, ipw61s qualifiedName, bool empty)
		{
              #region "xml-startelement..."
			// Clearing currentText here means text is collected only until the next element
			// starts.
			currentText = null;
			// Inside a skipped element, every start just goes one level deeper; state 4 is exempt
			// so its own depth rules apply.
			if (depth > 0 && state != 4)
			{
				depth++;
			}
			else
			{
				// Namespace and local name are joined, so href in namespace DAV: is tested as
				// "DAV:href".
				ipw61s tmp = ipw61s.l(namespaceUri, localName);
				switch (state)
				{
					case 0:
						if (tmp.g("DAV:multistatus"))
						{
							state = 1;
						}
						else depth++;
						break;
					case 1:
						if (tmp.g("DAV:response"))
						{
							state = 2;
							try
							{
								// Any ipw61bn raised by webdav.c3(0) at the start of a response is
								// ignored.
								webdav.c3(0);
							}
							catch(ipw61bn e3)
							{
							}
							responseXml = new j2cs.ipw61r();
							hrefText = new j2cs.ipw61r();
							responseXml.i("<" + ipw61s.c(qualifiedName) + ipw61s.c(BuildAttributes()) + ">");
						}
						else depth++;
						break;
					case 2:
						// href raises depth like any other child, and its end lowers it again.
						// Only its own text, up to its first child element, reaches hrefText.
						if (tmp.g("DAV:href"))
						{
							currentText = hrefText;
						}
						else if (tmp.g("DAV:propstat"))
						{
							state = 3;
							// Properties appended under this propstat get indexes from here up to
							// webdav.ef(). For example, if ef() is 3 now, the first such property
							// is entry 4.
							firstPropIndex = webdav.ef() + 1;
							statusText = new j2cs.ipw61r();
							break;
						}
						depth++;
						break;
					case 3:
						if (tmp.g("DAV:status"))
						{
							currentText = statusText;
						}
						else if (tmp.g("DAV:prop"))
						{
							state = 4;
							break;
						}
						else if (tmp.g("DAV:responsedescription"))
						{
							currentText = descriptionText;
						}

						depth++;
						break;
					case 4:
						/* Just parse in our properties. */
						if (depth == 0)
						{
							// In this mode only these five properties get a fresh buffer; any
							// other property element leaves currentText null and its text is
							// dropped.
							if (webdav.@as)
							{
								if (tmp.g("DAV:displayname"))
								{
									currentText = new j2cs.ipw61r();
								}
								else if (tmp.g("DAV:getcontentlanguage"))
								{
									currentText = new j2cs.ipw61r();
								}
								else if (tmp.g("DAV:getcontentlength"))
								{
									currentText = new j2cs.ipw61r();
								}
								else if (tmp.g("DAV:getcontenttype"))
								{
									currentText = new j2cs.ipw61r();
								}
								else if (tmp.g("DAV:getlastmodified"))
								{
									currentText = new j2cs.ipw61r();
								}
							}
							else
							{
								propertyXml = new j2cs.ipw61r();
								// Starts the captured XML with the element's own tag, self-closing
								// when the element is empty.
								propertyXml.i("<" + ipw61s.c(qualifiedName) + ipw61s.c(BuildAttributes()) + (empty ? "/>" : ">"));
							}
						}
						depth++;
						break;
					default:
						break;
				}
			}
               #endregion
		}

		public override void b4(ipw61s namespaceUri, ipw61s localName, ipw61s qualifiedName, bool empty)
		{
              #region "xml-endelement..."
			// The mirror of the depth rule in b3; an end inside a skipped element only lowers
			// depth.
			if ((depth > 0) && (state != 4))
				depth--;
			else
			{
				switch (state)
				{
					case 1:
						state = 0;
						break;
					case 2:
						state = 1;
						// hr receives each response only when webdav.@as is false.
						if (webdav.@as == false)
							webdav.hr(hrefText.g(), responseXml.g());
						hrefText = responseXml = null;
						break;
					case 3:
						state = 2;
						if (webdav.@as)
							webdav.j9(hrefText.g(), displayNameText.g(), languageText.g(), lengthText.g(), typeText.g(), modifiedText.g());
						else
						{
							try
							{
								ipw61s status, statusDescr;
								status = p(statusText.g());
								statusDescr = o(statusText.g());
								// Any status other than "200" gets ": " plus the response
								// description appended.
								if (!status.g("200"))
									statusDescr = ipw61s.l(statusDescr, ipw61s.l(ipw61s.e(": "), descriptionText.g()));
								// The status text is applied to this propstat's entries only when
								// a status was read and a first index was recorded.
								if (firstPropIndex > -1 && statusText.f() > 0)
									for (int ctr = firstPropIndex; ctr <= webdav.ef(); ctr++)
										webdav.h9(ctr, statusDescr);
							}
							catch(ipw61bn e2)
							{
							}
						}
						// The buffers are replaced so the next propstat starts empty.
						displayNameText = new j2cs.ipw61r();
						languageText = new j2cs.ipw61r();
						lengthText = new j2cs.ipw61r();
						typeText = new j2cs.ipw61r();
						modifiedText = new j2cs.ipw61r();
						firstPropIndex = -1;
						statusText = new j2cs.ipw61r();
						break;
					case 4:
						/* Parse our properties here. */
						if (depth == 0)
						{
							state = 3;
						}
						else
						{
							depth--;
							if (depth == 0)
							{
								// Reaching depth 0 here means a direct child of DAV:prop has just
								// closed.
								ipw61s tmp = ipw61s.l(namespaceUri, localName);
								try
								{
									if (webdav.@as)
									{
										if (tmp.g("DAV:displayname"))
										{
											displayNameText = currentText;
										}
										else if (tmp.g("DAV:getcontentlanguage"))
										{
											languageText = currentText;
										}
										else if (tmp.g("DAV:getcontentlength"))
										{
											lengthText = currentText;
										}
										else if (tmp.g("DAV:getcontenttype"))
										{
											typeText = currentText;
										}
										else if (tmp.g("DAV:getlastmodified"))
										{
											modifiedText = currentText;
										}
									}
									else
									{
										int size = webdav.ef() + 1;
										webdav.c3(size);
										// The entry's name is stored as a self-closing tag built
										// from the joined name, such as "<DAV:getetag/>".
										webdav.ia(size, ipw61s.l(ipw61s.l(ipw61s.e("<"), tmp), ipw61s.e("/>")));
										ipw61s props = propertyXml.g();
										int start = props.j(">") + 1;
										int end = props.h("<");
										// The value is stored only when one-past props.j(">") is
										// positive and props.h("<") lies beyond it.
										if (start > 0 && end > start)
											webdav.ib(size, ipw61s.e(props.d(start, end)));
										propertyXml = null;
									}
								}
								catch(ipw61bn e2)
								{
								}
							}
						}
						break;
					default:
						break;
				}
			}
               #endregion
		}

		protected internal ipw61s p(ipw61s statusStr)
		{
			// Returns the second token from ipw61a; any exception, including a missing token,
			// gives "200".
			ipw61a tokenizer = new ipw61a(statusStr);
			try
			{
				tokenizer.e();
				ipw61s val = tokenizer.e();
				return val;
			}
			catch(Exception e)
			{
				return ipw61s.e("200");
			}
		}

		protected internal ipw61s o(ipw61s statusStr)
		{
			ipw61a tokenizer = new ipw61a(statusStr);
			try
			{
				tokenizer.e();
				ipw61s val = tokenizer.e();
				// Returns everything after the second token plus one separator character; any
				// exception gives "OK".
				return ipw61s.e(statusStr.o(statusStr.j(ipw61s.c(val)) + val.s() + 1));
			}
			catch(Exception e)
			{
				return ipw61s.e("OK");
			}
		}

		public override void b5(ipw61s tag, ipw61s value)
		{
              #region "xml-addencode..."
			// An existing tag keeps its position and only its value changes; a new tag is appended
			// to both lists.
			int index = attrNames.n(tag);
			if (index < 0)
			{
				/* add new key. */
				attrNames.q(tag);
				attrValues.q(value);
			}
			else
			{
				/* replace just value. */
				attrValues.j(value, index);
			}
               #endregion
		}

		public override void b6(ipw61s tag)
		{
			int pos = attrNames.n(tag);
			if (pos > -1)
			{
				attrNames.a(pos);
				attrValues.a(pos);
			}
		}

		public override void b7(ipw61s chars)
		{
              #region "xml-addendtext..."
			if (currentText != null)
			{
				currentText.i(ipw61s.c(chars));
			}
               #endregion
		}

		public override void b8(ipw61s value, ipw61s tagname)
		{
			// Appends tagname to currentText only when value equals "CDATA".
			if (currentText != null && value.g("CDATA"))
				currentText.i(ipw61s.c(tagname));
		}
	}
}
