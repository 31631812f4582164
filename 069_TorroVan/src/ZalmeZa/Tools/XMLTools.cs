/*
 * Provides static helpers that write and read scalar values, strings, binary attachments and
 * nested messages as XML elements through a serialization or deserialization context. The writers
 * emit one element per value, and the Optional variants skip null values. The readers expect the
 * reader to be on the element already and take its text. Mandatory readers turn a null result into
 * the type's default value. Binary data is not inlined: it travels as an attachment id that the
 * context resolves.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using System.Xml;
using System.Globalization;
using TorroVan.Types;

namespace ZalmeZa.Tools
{
    public class XMLTools
    {

        /// <summary>
        /// Shared empty arrays used to look up and invoke the parameterless constructor in
        /// ReadCompatibleObject.
        /// </summary>
        private static Type[] NO_ARGS_TYPES = new Type[0];
        private static Object[] NO_ARGS = new Object[0];


        #region Writing routines

        /// <summary>
        /// Booleans are written as "y" or "n". ReadOptionalBoolInElement also accepts "true" and
        /// "1".
        /// </summary>
        public static void WriteMandatoryBoolInElement(bool b, SerializationContext context, string tagname)
        {
            context.XmlTextWriter.WriteStartElement(tagname);
            context.XmlTextWriter.WriteString(b ? "y" : "n");
            context.XmlTextWriter.WriteEndElement();
        }

        public static void WriteOptionalBoolInElement(bool? b, SerializationContext context, string tagname)
        {
            if (b != null)
            {
                WriteMandatoryBoolInElement((bool)b, context, tagname);
            }
        }

        public static void WriteMandatoryIntInElement(int i, SerializationContext context, string tagname)
        {
            context.XmlTextWriter.WriteStartElement(tagname);
            context.XmlTextWriter.WriteString(i.ToString());
            context.XmlTextWriter.WriteEndElement();
        }

        public static void WriteOptionalIntInElement(int? i, SerializationContext context, string tagname)
        {
            if (i != null)
            {
                WriteMandatoryIntInElement((int)i, context, tagname);
            }
        }

        /// <summary>
        /// Invariant culture makes the decimal point a '.', which matches the invariant parse in
        /// ReadOptionalDecimalInElement.
        /// </summary>
        public static void WriteMandatoryDecimalInElement(decimal d, SerializationContext context, string tagname)
        {
            context.XmlTextWriter.WriteStartElement(tagname);
            context.XmlTextWriter.WriteString(d.ToString(CultureInfo.InvariantCulture));
            context.XmlTextWriter.WriteEndElement();
        }

        public static void WriteOptionalDecimalInElement(decimal? d, SerializationContext context, string tagname)
        {
            if (d != null)
            {
                WriteMandatoryDecimalInElement((decimal)d, context, tagname);
            }
        }

        /// <summary>
        /// Takes a nullable long, so a null value still writes the element, with empty text.
        /// </summary>
        public static void WriteMandatoryLongInElement(long? l, SerializationContext context, string tagname)
        {
            context.XmlTextWriter.WriteStartElement(tagname);
            context.XmlTextWriter.WriteString(l.ToString());
            context.XmlTextWriter.WriteEndElement();
        }

        public static void WriteOptionalLongInElement(long? l, SerializationContext context, string tagname)
        {
            if (l != null)
            {
                WriteMandatoryLongInElement(l, context, tagname);
            }
        }

        /// <summary>
        /// This layout is the one ReadOptionalDateTimeInElement slices by fixed character
        /// positions, and one of the layouts ReadOptionalDateInElement accepts.
        /// </summary>
        public static void WriteMandatoryDateTimeInElement(DateTime d, SerializationContext context, string tagname)
        {
            context.XmlTextWriter.WriteStartElement(tagname);
            context.XmlTextWriter.WriteString(d.ToString("yyyy-MM-dd HH:mm:ss"));
            context.XmlTextWriter.WriteEndElement();
        }

        public static void WriteOptionalDateTimeInElement(DateTime? d, SerializationContext context, string tagname)
        {
            if (d != null)
            {
                WriteMandatoryDateTimeInElement((DateTime)d, context, tagname);
            }
        }

        public static void WriteMandatoryDateInElement(DateTime d, SerializationContext context, string tagname)
        {
            context.XmlTextWriter.WriteStartElement(tagname);
            context.XmlTextWriter.WriteString(d.ToString("yyyy-MM-dd"));
            context.XmlTextWriter.WriteEndElement();
        }

        public static void WriteOptionalDateInElement(DateTime? d, SerializationContext context, string tagname)
        {
            if (d != null)
            {
                WriteMandatoryDateInElement((DateTime)d, context, tagname);
            }
        }


        public static void WriteOptionalStringInElement(string s, SerializationContext context, string tagname)
        {
            if (s != null)
            {
                context.XmlTextWriter.WriteStartElement(tagname);
                context.XmlTextWriter.WriteString(s);
                context.XmlTextWriter.WriteEndElement();
            }
        }

        /// <summary>
        /// Behaves the same as the optional writer: a null string writes no element.
        /// </summary>
        public static void WriteMandatoryStringInElement(string s, SerializationContext context, string tagname)
        {
            if (s != null)
            {
                context.XmlTextWriter.WriteStartElement(tagname);
                context.XmlTextWriter.WriteString(s);
                context.XmlTextWriter.WriteEndElement();
            }
        }

        public static void WriteMessageInElement(IMessage msg, SerializationContext context, string tagname, Type defaultType)
        {
            if (msg != null)
            {
                msg.WriteToXML(context,tagname,defaultType);
            } 

        }

        /// <summary>
        /// Writes an empty element whose id attribute is the number the context assigns to the
        /// attachment, plus a size attribute from GetSize. That size is 0 for stream-backed data.
        /// Null or empty data writes nothing.
        /// </summary>
        public static void WriteBinaryDataInElement(BinaryData data, SerializationContext context, string tagname)
        {
            if (data != null && !data.IsEmpty())
            {
                context.XmlTextWriter.WriteStartElement(tagname);
                context.XmlTextWriter.WriteAttributeString("id", context.AddAttachment(data).ToString());
                context.XmlTextWriter.WriteAttributeString("size", (data.GetSize()).ToString());
                context.XmlTextWriter.WriteEndElement();
            }
        }

        #endregion

        #region Reading routines

        public static string ReadMandatoryStringInElement(DeserializationContext context)
        {
            return context.XmlTextReader.ReadString();
        }

        public static string ReadOptionalStringInElement(DeserializationContext context)
        {
            return context.XmlTextReader.ReadString();
        }

        /// <summary>
        /// A null result becomes false.
        /// </summary>
        public static Boolean ReadMandatoryBoolInElement(DeserializationContext context)
        {
            Boolean? b = XMLTools.ReadOptionalBoolInElement(context);
            if (b == null) return false;
            return (Boolean)b;
        }

        public static Boolean? ReadOptionalBoolInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                // Matching ignores case, so "TRUE" and "Y" count as true. Any other text is false,
                // not null.
                s=s.ToLower();
                if (s.Equals("true") || s.Equals("y") || s.Equals("1"))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            return null;
        }

        public static int ReadMandatoryIntInElement(DeserializationContext context)
        {
            int? i = XMLTools.ReadOptionalIntInElement(context);
            if (i == null) return 0;
            return (int)i;
        }

        public static int? ReadOptionalIntInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                // int.Parse throws on text that is not an integer.
                return int.Parse(s);
            }
            return null;
        }

        public static long ReadMandatoryLongInElement(DeserializationContext context)
        {
            long? i = XMLTools.ReadOptionalLongInElement(context);
            if (i == null) return 0L;
            return (long)i;
        }

        public static long? ReadOptionalLongInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                return long.Parse(s);
            }
            return null;
        }

        public static decimal ReadMandatoryDecimalInElement(DeserializationContext context)
        {
            decimal? d = XMLTools.ReadOptionalDecimalInElement(context);
            if(d==null) return 0.0m;
            return (decimal)d;
        }

        public static decimal? ReadOptionalDecimalInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                // Parses the text as a double with invariant formatting, then converts it to
                // decimal.
                return (decimal)(double.Parse(s, NumberFormatInfo.InvariantInfo));
            }
            return null;
        }



        public static DateTime ReadMandatoryTimeInElement(DeserializationContext context)
        {
            DateTime? d = XMLTools.ReadOptionalTimeInElement(context);
            // A null result becomes new DateTime(), which is DateTime.MinValue. The other
            // mandatory date readers do the same.
            if (d == null) return new DateTime();
            return (DateTime)d;
        }


        public static DateTime? ReadOptionalTimeInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                // The "s" pattern is the sortable form yyyy-MM-ddTHH:mm:ss, with a 'T' between
                // date and time.
                return DateTime.ParseExact(s, "s", CultureInfo.InvariantCulture);
            }
            return null;
        }



        public static DateTime ReadMandatoryDateInElement(DeserializationContext context)
        {
            DateTime? d = XMLTools.ReadOptionalDateInElement(context);
            if (d == null) return new DateTime();
            return (DateTime)d;
        }


        public static DateTime? ReadOptionalDateInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                // Accepts a date alone, the space-separated form written by
                // WriteMandatoryDateTimeInElement, or the sortable 'T' form. Other text throws
                // FormatException.
                return DateTime.ParseExact(s, new string[] { "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "s" }, CultureInfo.InvariantCulture, DateTimeStyles.None);
            }
            return null;
        }



        public static DateTime ReadMandatoryDateTimeInElement(DeserializationContext context)
        {
            DateTime? d = XMLTools.ReadOptionalDateTimeInElement(context);
            if (d == null) return new DateTime();
            return (DateTime)d;
        }


        public static DateTime? ReadOptionalDateTimeInElement(DeserializationContext context)
        {
            string s = context.XmlTextReader.ReadString();
            if (s != null)
            {
                // Reads fixed positions: characters 0-3 are the year, 5-6 the month, 8-9 the day,
                // 11-12 the hour, 14-15 the minute and 17-18 the second. Separator characters are
                // never checked, and text shorter than 19 characters makes Substring throw.
                // Milliseconds are always 0.
                return new DateTime(int.Parse(s.Substring(0, 4)),
                                   int.Parse(s.Substring(5, 2)),
                                   int.Parse(s.Substring(8, 2)),
                                   int.Parse(s.Substring(11, 2)),
                                   int.Parse(s.Substring(14, 2)),
                                   int.Parse(s.Substring(17, 2)),0);
            }
            return null;
        }



        public static void ReadStringListInElement(IList<string> list, DeserializationContext context, string elementName)
        {
            // The target depth is one below the container element the reader is on, so only direct
            // children are matched.
            int level = context.XmlTextReader.Depth + 1;
            int index = 0;

            while (true)
            {
                context.XmlTextReader.Read();
                // Elements at the target depth with another name are passed over, and deeper nodes
                // match neither branch.
                if (context.XmlTextReader.Depth == level)
                {
                    if (context.XmlTextReader.NodeType == XmlNodeType.Element && context.XmlTextReader.Name == elementName)
                    {
                        // The error context names the item by element name and position, such as
                        // item[0] then item[1], so errors point at the failing entry.
                        context.ErrorBag.PushContext(context.XmlTextReader.Name + "[" + index + "]");
                        list.Add(XMLTools.ReadMandatoryStringInElement(context));
                        context.ErrorBag.PopContext();
                        index++;
                    }
                }
                else
                {
                    // Reaching a depth above the children means the container's end tag. For
                    // example, a container at depth 0 gives level 1, and its end tag at depth 0
                    // stops the loop.
                    if (context.XmlTextReader.Depth < level)
                    {
                        break;
                    }
                }
            } 

        }



        /// <summary>
        /// Only registers the empty data object with the context under the element's id attribute;
        /// the bytes are filled in later through the context. A missing or non-numeric id makes
        /// int.Parse throw.
        /// </summary>
        public static void ReadBinaryDataInElement(BinaryData data, DeserializationContext context)
        {
            data.Clear();
            int attachment = int.Parse(context.XmlTextReader.GetAttribute("id"));
            context.AddAttachment(attachment, data);
        }

        public static IMessage ReadCompatibleObject(DeserializationContext context, Type defaultType)
        {
            System.Reflection.ConstructorInfo constructor = null;
            // The optional sdstype attribute selects a subtype in place of defaultType.
            string typeName = context.XmlTextReader.GetAttribute("sdstype");
            if(typeName!=null) {
                // The name is resolved in defaultType's namespace and assembly. If it does not
                // resolve, the default type is kept and no error is raised.
                Type newType = Type.GetType(defaultType.Namespace + "."+typeName+","+defaultType.Assembly);
                if (newType != null)
                {
                    defaultType = newType;
                }
            }
            // GetConstructor with an empty type array finds only a public parameterless instance
            // constructor.
            constructor = defaultType.GetConstructor(NO_ARGS_TYPES);
            if (constructor == null)
            {
                throw new ArgumentException("Type has no default constructor");
            }

            // The instance is created empty and then fills itself from the current element through
            // ReadFromXML.
            IMessage msg = (IMessage)constructor.Invoke(NO_ARGS);
            msg.ReadFromXML(context);
            return msg;

        }

        #endregion


    }
}
