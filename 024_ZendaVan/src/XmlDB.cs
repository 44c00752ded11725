/*
 * Keeps a list of records of type T in memory and mirrors it to an XML file named after the list
 * in the given folder. Every public method holds an in-process Mutex, and each change rewrites the
 * whole file through Save. Records are written and read by reflection over T's public fields, with
 * one child element per field. A uid element stores the counter that GetUid hands out. Lookups
 * return fresh copies made with T.Copy, so callers never hold the stored objects.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Reflection;
using System.Collections;
using System.Threading;

namespace ZendaVan
{
	/// <summary>
	/// XmlDB matches records by the string from GetId and uses Copy both to update stored records
	/// and to hand out copies.
	/// </summary>
	interface IXmlDBItem<T> where T : IXmlDBItem<T>, new()
	{
		string GetId();
		void Copy(T src);
	}

	class XmlDB<T> where T : IXmlDBItem<T>, new()
	{ 
		/// <summary>
		/// Element name of the counter, written beside the records inside the root element.
		/// </summary>
		const string UIdTag = "uid";
		private ArrayList List;
		private string Name, FilePath;
		private uint UId;
		/// <summary>
		/// Unnamed, so it only serializes threads within this process; the owning thread may
		/// acquire it again.
		/// </summary>
		private Mutex Mtx;

		public XmlDB(string name, string path)
		{
			Name = name;
			FilePath = path;
			List = new ArrayList();
			Mtx = new Mutex();
			UId = 0;

			Mtx.WaitOne();
			Load();
			Mtx.ReleaseMutex();
		}

		public void Clear()
		{
			Mtx.WaitOne();
			List.Clear();
			UId = 0;
			Save();
			Mtx.ReleaseMutex();
		}

		/// <summary>
		/// Removes the first stored record whose id equals item's; the file is saved even when
		/// nothing matched.
		/// </summary>
		public void Delete(T item)
		{
			Mtx.WaitOne();

			foreach (T tmp in List)
			{
				if (tmp.GetId() == item.GetId())
				{
					List.Remove(tmp);
					break;
				}
			}
			
			Save();
			Mtx.ReleaseMutex();
		}

        /// <summary>
        /// Copies item into the stored record with the same id; when none matches and addIfNew is
        /// set, it stores a new T filled by Copy, so the caller's object is never kept. The file is
        /// written only when something changed.
        /// </summary>
        public void Update(T item, bool addIfNew)
        {
            bool saveNeeded = false;
            Mtx.WaitOne();

            foreach (T tmp in List)
            {
                if (tmp.GetId() == item.GetId())
                {
                    tmp.Copy(item);
                    saveNeeded = true;
                    break;
                }
            }

            if (!saveNeeded)
            {
                if (addIfNew)
                {
                    T newItem = new T();
                    newItem.Copy(item);
                    List.Add(newItem);
                    saveNeeded = true;
                }
            }

            if (saveNeeded)
                Save();

            Mtx.ReleaseMutex();
        }

		public int GetCount() 
		{
			Mtx.WaitOne();
			int ret = List.Count;
			Mtx.ReleaseMutex();
			return ret;
		}

		public T GetFirstRecord()
		{
			Mtx.WaitOne();
			T ret = default(T);

			foreach (T rec in List)
			{
                T newT = new T();
				ret = newT;
				ret.Copy(rec);
				break;
			}

			Mtx.ReleaseMutex();
			return ret;
		}

		/// <summary>
		/// A negative or out-of-range idx returns default(T).
		/// </summary>
		public T GetRecord(int idx) 
		{
			Mtx.WaitOne();
			T ret = default(T);

			for (int i = 0; i < List.Count; i++)
			{
				if (i == idx)
				{
                    T newT = new T();
					ret = newT;
					ret.Copy((T)List[i]);
					break;
				}
			}

			Mtx.ReleaseMutex();
			return ret;
		}

		public T GetRecord(string id) 
		{
			Mtx.WaitOne();
			T ret = default(T);

			foreach (T rec in List)
			{
				if (rec.GetId() == id)
				{
                    T newT = new T();
					ret = newT;
					ret.Copy(rec);
					break;
				}
			}

			Mtx.ReleaseMutex();
			return ret;
		} 

		/// <summary>
		/// Returns the current counter and saves the incremented value, so ids keep rising across
		/// restarts until Clear resets it; a stored uid of 5 returns 5 and saves 6.
		/// </summary>
		public uint GetUid()
		{
			Mtx.WaitOne();
			uint ret = UId;
			UId++;
			Save();
			Mtx.ReleaseMutex();
			return ret;
		}
 
		/// <summary>
		/// A missing file, malformed XML or a root element not named Name throws and is swallowed,
		/// leaving the list empty.
		/// </summary>
		private void Load()
		{
			List.Clear();

			try
			{
                XmlDocument xml = new XmlDocument();
                xml.XmlResolver = null;
				StreamReader reader = new StreamReader(GetFilename());
				xml.LoadXml(reader.ReadToEnd());
				reader.Close();
                               
				XmlNode node = xml.DocumentElement;
				if (node.Name != Name) throw new Exception();

				for (node = node.FirstChild; node != null; node = node.NextSibling)
				{
                    T newT = new T();
					T item = newT;

					// Child elements are matched to T by its type name; other elements are
					// ignored, except the uid element.
					if (node.Name == item.GetType().Name)
					{
						FieldInfo[] fields = item.GetType().GetFields();

						for (XmlNode fld = node.FirstChild; fld != null; fld = fld.NextSibling)
						{
							foreach (FieldInfo info in fields)
							{
								if (info.Name == fld.Name)
								{
									string fText = fld.InnerText;

									// Only string, Int32, UInt32, Double and DateTime fields are
									// set; a value that fails to convert throws and ends the whole
									// load there, keeping the records already added.
									switch (info.FieldType.Name.ToLower())
									{
										case "string": info.SetValue(item, fText); break;
										case "int32": info.SetValue(item, Convert.ToInt32(fText)); break;
										case "uint32": info.SetValue(item, Convert.ToUInt32(fText)); break;
										case "double": info.SetValue(item, Convert.ToDouble(fText)); break;
										case "datetime": info.SetValue(item, Convert.ToDateTime(fText)); break;
									}

									break;
								}
							}
						}

						List.Add(item);
					}
					else if (node.Name == UIdTag)
					{
						// A bad counter value alone is ignored and leaves UId unchanged.
						try { UId = Convert.ToUInt32(node.InnerText); }
						catch (Exception) { }
					}
				}
			}
			catch (Exception) { }
		}
 
		private void Save()
		{
			XmlDocument xml = new XmlDocument();
			XmlElement listNode = xml.CreateElement(Name);

			foreach (T item in List)
			{
				XmlElement node = xml.CreateElement(item.GetType().Name);
				FieldInfo[] fields = item.GetType().GetFields();

				foreach (FieldInfo info in fields)
				{
					// Exact equality with Public skips static and readonly fields, whose
					// attributes carry extra flags.
					if (info.Attributes == FieldAttributes.Public)
					{
						string val = info.GetValue(item).ToString();
						AppendFieldToNode(xml, node, info.Name, val);
					}
				}

				listNode.AppendChild(node);
			}

			// The counter is written after the records, so it is the root's last child.
			AppendFieldToNode(xml, listNode, UIdTag, UId.ToString());

			StreamWriter writer = new StreamWriter(GetFilename());
			// The declaration is written by hand because only the root element's OuterXml follows,
			// and the writer's default UTF-8 encoding matches it.
			writer.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\"?>");
			writer.Write(listNode.OuterXml); 
			writer.Close(); 
		}

		private void AppendFieldToNode(XmlDocument xml, XmlNode node, string tag, string text)
		{
			XmlElement element = xml.CreateElement(tag);
			XmlText txtNode = xml.CreateTextNode(text);
			element.AppendChild(txtNode);
			node.AppendChild(element);
		}

		private string GetFilename()
		{
			return Path.Combine(FilePath, Name + ".xml");
		}  
	}
}
