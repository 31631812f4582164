/*
 * Turns VotingResult objects into XML and reads them back, covering a tree of VotingResult,
 * Classifier, Class and Covariance elements in one schema namespace. The outer serializer chooses
 * a reader or writer: an injected one if it was given, otherwise the base class's. It then hands
 * the root call to BaseWriter.Write6_VotingResult or BaseReader.Read6_VotingResult. The writer
 * walks the object tree top-down with one method per level and writes each optional value only
 * when its Specified flag is set. The reader mirrors this and sets those flags when it meets the
 * matching attribute or element, but it needs InitIDs to fill its name fields before any Read
 * method runs. XmlSerializerContract registers VotingResult with this serializer under a single
 * type key.
 */
namespace Zendelor.XClassify.CLIX.Config.VotingResultSerializer {
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    internal sealed class VotingResultSerializer : VotingResultSerializerBase {
        
        /// <summary>
        /// Returned by CreateReader in place of the base reader. It is set only by the
        /// constructors, and null means the base class supplies the reader.
        /// </summary>
        private VotingResultReader _reader;
        
        /// <summary>
        /// Returned by CreateWriter in place of the base writer. It is set only by the
        /// constructors, and null means the base class supplies the writer.
        /// </summary>
        private VotingResultWriter _writer;
        
        /// <summary>
        /// Leaves both fields null, so CreateReader and CreateWriter fall through to the base
        /// class. This is the form XmlSerializerContract creates and hands out.
        /// </summary>
        public VotingResultSerializer() {
        }
        
        public VotingResultSerializer(VotingResultReader reader) {
            this._reader = reader;
        }
        
        public VotingResultSerializer(VotingResultWriter writer) {
            this._writer = writer;
        }
        
        /// <summary>
        /// Supplies both directions at once. Either argument may be null, which restores the base
        /// behaviour for that direction only.
        /// </summary>
        public VotingResultSerializer(VotingResultReader reader, VotingResultWriter writer) {
            this._reader = reader;
            this._writer = writer;
        }
        
        /// <summary>
        /// An injected reader takes precedence. Deserialize casts whatever is returned here to
        /// BaseReader, so a supplied reader must derive from BaseReader or the cast throws
        /// InvalidCastException.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationReader CreateReader() {
            if ((this._reader != null)) {
                return this._reader;
            }
            return base.CreateReader();
        }
        
        /// <summary>
        /// An injected writer takes precedence. Serialize casts the result to BaseWriter, so a
        /// supplied writer must derive from it or the cast throws InvalidCastException.
        /// </summary>
        protected override System.Xml.Serialization.XmlSerializationWriter CreateWriter() {
            if ((this._writer != null)) {
                return this._writer;
            }
            return base.CreateWriter();
        }
        
        /// <summary>
        /// IsStartElement first moves past whitespace, comments and processing instructions, then
        /// checks both local name and namespace. A VotingResult element in another namespace, or
        /// any other root element, gives false.
        /// </summary>
        public override bool CanDeserialize(System.Xml.XmlReader xmlReader) {
            return xmlReader.IsStartElement("VotingResult", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
        }
        
        /// <summary>
        /// Sends the whole object to the root write method, which begins the document itself.
        /// </summary>
        protected override void Serialize(object objectToSerialize, System.Xml.Serialization.XmlSerializationWriter writer) {
            ((VotingResultSerializer.BaseWriter)(writer)).Write6_VotingResult(objectToSerialize);
        }
        
        /// <summary>
        /// May return null instead of throwing: when the input holds no element at all,
        /// Read6_VotingResult only reports the node as unknown and returns null.
        /// </summary>
        protected override object Deserialize(System.Xml.Serialization.XmlSerializationReader reader) {
            return ((VotingResultSerializer.BaseReader)(reader)).Read6_VotingResult();
        }
        
        /// <summary>
        /// Each WriteN method handles one element type and calls the next lower one for every item
        /// in its child collection, in the order VotingResult, Classifier, Class, Covariance.
        /// </summary>
        internal class BaseWriter : System.Xml.Serialization.XmlSerializationWriter {
            
            /// <summary>
            /// Entry point for a whole document. A null root still yields a document holding an
            /// empty VotingResult element, which the reader turns back into an object with an empty
            /// classifier list rather than into null.
            /// </summary>
            protected internal void Write6_VotingResult(object o) {
                this.WriteStartDocument();
                if ((o == null)) {
                    this.WriteEmptyTag("VotingResult", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
                    return;
                }
                // Called before Write5_VotingResult opens the element, so the base writer treats
                // the next element it writes as the document root.
                this.TopLevelElement();
                this.Write5_VotingResult("VotingResult", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", ((Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult)(o)), false, false);
            }
            
            /// <summary>
            /// Shows the pattern shared by every WriteN method. A null object writes an xsi:nil
            /// element only when isNullable is true, and otherwise writes nothing. When needType is
            /// false the runtime type must match exactly, so a subclass of VotingResult throws
            /// rather than being written.
            /// </summary>
            private void Write5_VotingResult(string n, string ns, Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                // Every call site passes needType as false, so each element written here carries
                // an xsi:type attribute naming its own schema type. The reader's checkType test
                // accepts exactly that type.
                if ((needType == false)) {
                    this.WriteXsiType("VotingResult", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
                }
                // A null collection writes no Classifier children, which gives the same output as
                // an empty collection.
                Zendelor.XClassify.CLIX.Config.VotingResult.ClassifierCollection a_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.ClassifierCollection)(o.__ClassifierCollection));
                if ((a_0_0 != null)) {
                    for (int ia = 0; (ia < a_0_0.Count); ia = (ia + 1)) {
                        this.Write4_Classifier("Classifier", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", ((Zendelor.XClassify.CLIX.Config.VotingResult.Classifier)(a_0_0[ia])), false, false);
                    }
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// All attributes are written before any child element, because once a child starts no
            /// further attribute can be added to this element.
            /// </summary>
            private void Write4_Classifier(string n, string ns, Zendelor.XClassify.CLIX.Config.VotingResult.Classifier o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.Config.VotingResult.Classifier))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == false)) {
                    this.WriteXsiType("Classifier", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
                }
                // The Specified flag decides whether the attribute appears, not the value. Id 0
                // with the flag set is written as Id="0", while any Id with the flag clear is left
                // out.
                if ((o.__IdSpecified == true)) {
                    this.WriteAttribute("Id", "", System.Xml.XmlConvert.ToString(((int)(o.__Id))));
                }
                this.WriteAttribute("Name", "", ((string)(o.__Name)));
                this.WriteAttribute("Engine", "", ((string)(o.__Engine)));
                // The child order is fixed here: all Class elements first, then Hits, Rejects and
                // Substitutions. The reader accepts these children in any order.
                Zendelor.XClassify.CLIX.Config.VotingResult.ClassCollection a_7_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.ClassCollection)(o.__ClassCollection));
                if ((a_7_0 != null)) {
                    for (int ia = 0; (ia < a_7_0.Count); ia = (ia + 1)) {
                        this.Write3_Class("Class", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", ((Zendelor.XClassify.CLIX.Config.VotingResult.Class)(a_7_0[ia])), false, false);
                    }
                }
                if ((o.__HitsSpecified == true)) {
                    this.WriteElementStringRaw("Hits", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((double)(o.__Hits))));
                }
                if ((o.__RejectsSpecified == true)) {
                    this.WriteElementStringRaw("Rejects", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((double)(o.__Rejects))));
                }
                if ((o.__SubstitutionsSpecified == true)) {
                    this.WriteElementStringRaw("Substitutions", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((double)(o.__Substitutions))));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Writes the Id attribute, then Confidence, the Covariance list, and the count and
            /// RestConfidence elements. Each optional element is written only when its own
            /// Specified flag is set.
            /// </summary>
            private void Write3_Class(string n, string ns, Zendelor.XClassify.CLIX.Config.VotingResult.Class o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.Config.VotingResult.Class))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == false)) {
                    this.WriteXsiType("Class", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
                }
                if ((o.__IdSpecified == true)) {
                    this.WriteAttribute("Id", "", System.Xml.XmlConvert.ToString(((int)(o.__Id))));
                }
                if ((o.__ConfidenceSpecified == true)) {
                    this.WriteElementStringRaw("Confidence", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((double)(o.__Confidence))));
                }
                Zendelor.XClassify.CLIX.Config.VotingResult.CovarianceCollection a_5_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.CovarianceCollection)(o.__CovarianceCollection));
                if ((a_5_0 != null)) {
                    for (int ia = 0; (ia < a_5_0.Count); ia = (ia + 1)) {
                        this.Write2_Covariance("Covariance", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", ((Zendelor.XClassify.CLIX.Config.VotingResult.Covariance)(a_5_0[ia])), false, false);
                    }
                }
                // Counts are written as int, for example 12 as "12", and read back with
                // XmlConvert.ToInt32.
                if ((o.__DocCountSpecified == true)) {
                    this.WriteElementStringRaw("DocCount", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((int)(o.__DocCount))));
                }
                if ((o.__HitCountSpecified == true)) {
                    this.WriteElementStringRaw("HitCount", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((int)(o.__HitCount))));
                }
                if ((o.__MatchCountSpecified == true)) {
                    this.WriteElementStringRaw("MatchCount", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((int)(o.__MatchCount))));
                }
                if ((o.__RestConfidenceSpecified == true)) {
                    this.WriteElementStringRaw("RestConfidence", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd", System.Xml.XmlConvert.ToString(((double)(o.__RestConfidence))));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Covariance carries its number as element text rather than in a child element. A
            /// Covariance with Id 2 and Value 0.75 becomes an element with attribute Id="2", an
            /// xsi:type attribute and the text 0.75.
            /// </summary>
            private void Write2_Covariance(string n, string ns, Zendelor.XClassify.CLIX.Config.VotingResult.Covariance o, bool isNullable, bool needType) {
                if ((o == null)) {
                    if (isNullable) {
                        this.WriteNullTagLiteral(n, ns);
                    }
                    return;
                }
                if ((needType == false)) {
                    System.Type t = o.GetType();
                    if ((t != typeof(Zendelor.XClassify.CLIX.Config.VotingResult.Covariance))) {
                        throw this.CreateUnknownTypeException(o);
                    }
                }
                this.WriteStartElement(n, ns, o, false, null);
                if ((needType == false)) {
                    this.WriteXsiType("Covariance", "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
                }
                if ((o.__IdSpecified == true)) {
                    this.WriteAttribute("Id", "", System.Xml.XmlConvert.ToString(((int)(o.__Id))));
                }
                // With __ValueSpecified clear the element stays empty. The reader then returns a
                // Covariance whose flag is also clear.
                if ((o.__ValueSpecified == true)) {
                    this.WriteValue(System.Xml.XmlConvert.ToString(((double)(o.__Value))));
                }
                this.WriteEndElement(o);
            }
            
            /// <summary>
            /// Left empty, so this writer registers no per-type callbacks.
            /// </summary>
            protected override void InitCallbacks() {
            }
        }
        
        /// <summary>
        /// Each ReadN method checks the optional xsi:type, creates the object, reads its
        /// attributes, then loops over child nodes until the matching end element. Any node it does
        /// not recognise goes to UnknownNode instead of ending the read.
        /// </summary>
        internal class BaseReader : System.Xml.Serialization.XmlSerializationReader {
            
            /// <summary>
            /// These name fields are filled by InitIDs from the reader's NameTable. They stay null
            /// until then, so no element or attribute can match before InitIDs has run.
            /// </summary>
            private string id14_DocCount;
            
            private string id9_Hits;
            
            private string id17_RestConfidence;
            
            private string id15_HitCount;
            
            private string id8_Class;
            
            private string id13_Covariance;
            
            private string id10_Rejects;
            
            private string id7_Engine;
            
            private string id16_MatchCount;
            
            /// <summary>
            /// The atom compared against Reader.NamespaceURI for attributes, as opposed to
            /// id2_Item, which is used for elements.
            /// </summary>
            private string id5_Item;
            
            private string id3_Classifier;
            
            private string id6_Name;
            
            private string id11_Substitutions;
            
            private string id12_Confidence;
            
            /// <summary>
            /// The schema namespace atom; every element name check pairs a local name with this
            /// namespace.
            /// </summary>
            private string id2_Item;
            
            private string id1_VotingResult;
            
            private string id4_Id;
            
            /// <summary>
            /// MoveToContent skips the XML declaration, comments and whitespace before the root. A
            /// root element with another name or namespace throws, while input without any element
            /// goes to UnknownNode and the method returns null.
            /// </summary>
            protected internal object Read6_VotingResult() {
                object o = null;
                this.Reader.MoveToContent();
                if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                    if (((this.Reader.LocalName == this.id1_VotingResult) 
                                && (this.Reader.NamespaceURI == this.id2_Item))) {
                        // isNullable is false, so an xsi:nil on the root is not turned into null.
                        // checkType is true, so a foreign xsi:type on the root throws.
                        o = this.Read5_VotingResult(false, true);
                    }
                    else {
                        throw this.CreateUnknownNodeException();
                    }
                }
                else {
                    this.UnknownNode(null, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:VotingResult");
                }
                return o;
            }
            
            /// <summary>
            /// Shared ReadN template. With checkType set, a missing xsi:type passes, but one that
            /// is present must name exactly this type in the schema namespace. When isNullable is
            /// true and ReadNull finds xsi:nil, null is returned, but only after the type check.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult Read5_VotingResult(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType == true) 
                            ? this.GetXsiType() : null);
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && ((((xsiType == null) 
                            || ((xsiType.Name == this.id1_VotingResult) 
                            && (xsiType.Namespace == this.id2_Item))) 
                            == false)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult o;
                o = new Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult();
                // The list is created before any reading, so an empty or childless VotingResult
                // element still yields an empty collection rather than null.
                Zendelor.XClassify.CLIX.Config.VotingResult.ClassifierCollection a_0_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.ClassifierCollection)(o.__ClassifierCollection));
                if ((((object)(a_0_0_0)) == null)) {
                    o.__ClassifierCollection = new Zendelor.XClassify.CLIX.Config.VotingResult.ClassifierCollection();
                    a_0_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.ClassifierCollection)(o.__ClassifierCollection));
                }
                bool[] paramsRead = new bool[1];
                // VotingResult has no attributes of its own. Every attribute except a namespace
                // declaration is passed to UnknownNode.
                while (this.Reader.MoveToNextAttribute()) {
                    if ((this.IsXmlnsAttribute(this.Reader.Name) == false)) {
                        this.UnknownNode(o);
                    }
                }
                // Moves back from the last attribute to the element node, because IsEmptyElement
                // and ReadStartElement must be called on the element, not on an attribute.
                this.Reader.MoveToElement();
                // A self-closing element has no end tag, so Skip steps past it and the method
                // returns before ReadEndElement would look for one.
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                // The iteration counter and the ReaderCount snapshot let CheckReaderCount spot a
                // pass through the loop that consumed no input.
                int whileIterations0 = 0;
                int readerCount0 = this.ReaderCount;
                // Stopping on None as well as EndElement ends the loop at end of input instead of
                // repeating forever.
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        if (((this.Reader.LocalName == this.id3_Classifier) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            if ((a_0_0_0 == null)) {
                                this.Reader.Skip();
                            }
                            else {
                                // Classifiers are read with isNullable false and checkType true,
                                // so each one always becomes a new object and its xsi:type, if
                                // present, must be Classifier.
                                a_0_0_0.Add(this.Read4_Classifier(false, true));
                            }
                        }
                        else {
                            // Any other element goes to UnknownNode, which passes over it so the
                            // loop can move on to the next sibling.
                            this.UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Classifier");
                        }
                    }
                    else {
                        this.UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Classifier");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations0, ref readerCount0);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// paramsRead records which single-valued items have been seen: slots 0 to 2 for Id,
            /// Name and Engine, and slots 4 to 6 for Hits, Rejects and Substitutions. A repeated
            /// item fails its slot test and is reported as unknown, so the first occurrence wins.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.Config.VotingResult.Classifier Read4_Classifier(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType == true) 
                            ? this.GetXsiType() : null);
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && ((((xsiType == null) 
                            || ((xsiType.Name == this.id3_Classifier) 
                            && (xsiType.Namespace == this.id2_Item))) 
                            == false)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.Config.VotingResult.Classifier o;
                o = new Zendelor.XClassify.CLIX.Config.VotingResult.Classifier();
                Zendelor.XClassify.CLIX.Config.VotingResult.ClassCollection a_13_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.ClassCollection)(o.__ClassCollection));
                if ((((object)(a_13_0_0)) == null)) {
                    o.__ClassCollection = new Zendelor.XClassify.CLIX.Config.VotingResult.ClassCollection();
                    a_13_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.ClassCollection)(o.__ClassCollection));
                }
                bool[] paramsRead = new bool[7];
                while (this.Reader.MoveToNextAttribute()) {
                    if ((((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id4_Id) 
                                && (this.Reader.NamespaceURI == this.id5_Item))) == true)) {
                        // XmlConvert.ToInt32 throws on non-numeric text such as Id="x" and on
                        // values outside the int range. Either case aborts the read.
                        o.__Id = System.Xml.XmlConvert.ToInt32(this.Reader.Value);
                        o.__IdSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if ((((paramsRead[1] == false) 
                                && ((this.Reader.LocalName == this.id6_Name) 
                                && (this.Reader.NamespaceURI == this.id5_Item))) == true)) {
                        // Name and Engine have no Specified flags. If the attribute is absent, the
                        // field keeps whatever value the constructor gave it.
                        o.__Name = this.Reader.Value;
                        paramsRead[1] = true;
                    }
                    else if ((((paramsRead[2] == false) 
                                && ((this.Reader.LocalName == this.id7_Engine) 
                                && (this.Reader.NamespaceURI == this.id5_Item))) == true)) {
                        o.__Engine = this.Reader.Value;
                        paramsRead[2] = true;
                    }
                    else if ((this.IsXmlnsAttribute(this.Reader.Name) == false)) {
                        this.UnknownNode(o, ":Id, :Name, :Engine");
                    }
                }
                this.Reader.MoveToElement();
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations1 = 0;
                int readerCount1 = this.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        if (((this.Reader.LocalName == this.id8_Class) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            if ((a_13_0_0 == null)) {
                                this.Reader.Skip();
                            }
                            else {
                                // Class is a list, so it has no paramsRead slot and every
                                // occurrence is added in document order.
                                a_13_0_0.Add(this.Read3_Class(false, true));
                            }
                        }
                        else if ((((paramsRead[4] == false) 
                                    && ((this.Reader.LocalName == this.id9_Hits) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            // Example: with two Hits elements holding 2 and then 5, the first sets
                            // __Hits to 2 and marks slot 4. The second then fails the slot test
                            // and falls through to UnknownNode, so __Hits stays 2.
                            o.__HitsSpecified = true;
                            // ReadElementString reads the text and consumes the whole Hits
                            // element, leaving the reader on the next sibling.
                            o.__Hits = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if ((((paramsRead[5] == false) 
                                    && ((this.Reader.LocalName == this.id10_Rejects) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__RejectsSpecified = true;
                            o.__Rejects = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else if ((((paramsRead[6] == false) 
                                    && ((this.Reader.LocalName == this.id11_Substitutions) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__SubstitutionsSpecified = true;
                            o.__Substitutions = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else {
                            this.UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Class, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Hits, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Rejects, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Substitutions");
                        }
                    }
                    else {
                        // Non-element content directly inside Classifier, such as stray text, is
                        // reported as unknown rather than stored.
                        this.UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Class, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Hits, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Rejects, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Substitutions");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations1, ref readerCount1);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Reads Class with the same pattern, and child elements may arrive in any order
            /// because each pass tests all names again. Covariance may repeat. Confidence,
            /// DocCount, HitCount, MatchCount and RestConfidence are each taken once, through
            /// paramsRead slots 1 and 3 to 6.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.Config.VotingResult.Class Read3_Class(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType == true) 
                            ? this.GetXsiType() : null);
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && ((((xsiType == null) 
                            || ((xsiType.Name == this.id8_Class) 
                            && (xsiType.Namespace == this.id2_Item))) 
                            == false)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.Config.VotingResult.Class o;
                o = new Zendelor.XClassify.CLIX.Config.VotingResult.Class();
                // As with the classifier list, the collection is created up front, so a Class
                // without Covariance children ends up with an empty collection.
                Zendelor.XClassify.CLIX.Config.VotingResult.CovarianceCollection a_13_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.CovarianceCollection)(o.__CovarianceCollection));
                if ((((object)(a_13_0_0)) == null)) {
                    o.__CovarianceCollection = new Zendelor.XClassify.CLIX.Config.VotingResult.CovarianceCollection();
                    a_13_0_0 = ((Zendelor.XClassify.CLIX.Config.VotingResult.CovarianceCollection)(o.__CovarianceCollection));
                }
                bool[] paramsRead = new bool[7];
                while (this.Reader.MoveToNextAttribute()) {
                    if ((((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id4_Id) 
                                && (this.Reader.NamespaceURI == this.id5_Item))) == true)) {
                        // The Id attribute is parsed the same way as in Read4_Classifier, so the
                        // same input-format rules apply.
                        o.__Id = System.Xml.XmlConvert.ToInt32(this.Reader.Value);
                        o.__IdSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if ((this.IsXmlnsAttribute(this.Reader.Name) == false)) {
                        this.UnknownNode(o, ":Id");
                    }
                }
                this.Reader.MoveToElement();
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations2 = 0;
                int readerCount2 = this.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        if ((((paramsRead[1] == false) 
                                    && ((this.Reader.LocalName == this.id12_Confidence) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__ConfidenceSpecified = true;
                            o.__Confidence = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                            paramsRead[1] = true;
                        }
                        else if (((this.Reader.LocalName == this.id13_Covariance) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) {
                            if ((a_13_0_0 == null)) {
                                this.Reader.Skip();
                            }
                            else {
                                a_13_0_0.Add(this.Read2_Covariance(false, true));
                            }
                        }
                        else if ((((paramsRead[3] == false) 
                                    && ((this.Reader.LocalName == this.id14_DocCount) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__DocCountSpecified = true;
                            // Count elements use XmlConvert.ToInt32, so a value such as 3000000000
                            // is outside the int range and fails the read.
                            o.__DocCount = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[3] = true;
                        }
                        else if ((((paramsRead[4] == false) 
                                    && ((this.Reader.LocalName == this.id15_HitCount) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__HitCountSpecified = true;
                            o.__HitCount = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[4] = true;
                        }
                        else if ((((paramsRead[5] == false) 
                                    && ((this.Reader.LocalName == this.id16_MatchCount) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__MatchCountSpecified = true;
                            o.__MatchCount = System.Xml.XmlConvert.ToInt32(this.Reader.ReadElementString());
                            paramsRead[5] = true;
                        }
                        else if ((((paramsRead[6] == false) 
                                    && ((this.Reader.LocalName == this.id17_RestConfidence) 
                                    && (this.Reader.NamespaceURI == this.id2_Item))) == true)) {
                            o.__RestConfidenceSpecified = true;
                            o.__RestConfidence = System.Xml.XmlConvert.ToDouble(this.Reader.ReadElementString());
                            paramsRead[6] = true;
                        }
                        else {
                            // Elements outside the six known names, or a second copy of a
                            // single-valued one, are reported as unknown and skipped.
                            this.UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Confidence, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Covariance, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:DocCount, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:HitCount, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:MatchCount, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:RestConfidence");
                        }
                    }
                    else {
                        this.UnknownNode(o, "http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Confidence, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:Covariance, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:DocCount, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:HitCount, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:MatchCount, http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:RestConfidence");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations2, ref readerCount2);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Covariance has only the Id attribute and a numeric text value, so any child element
            /// counts as unknown.
            /// </summary>
            protected virtual Zendelor.XClassify.CLIX.Config.VotingResult.Covariance Read2_Covariance(bool isNullable, bool checkType) {
                System.Xml.XmlQualifiedName xsiType = ((checkType == true) 
                            ? this.GetXsiType() : null);
                bool isNull = false;
                if ((isNullable == true)) {
                    isNull = this.ReadNull();
                }
                if (((checkType == true) 
                            && ((((xsiType == null) 
                            || ((xsiType.Name == this.id13_Covariance) 
                            && (xsiType.Namespace == this.id2_Item))) 
                            == false)))) {
                    throw this.CreateUnknownTypeException(xsiType);
                }
                if ((isNull == true)) {
                    return null;
                }
                Zendelor.XClassify.CLIX.Config.VotingResult.Covariance o;
                o = new Zendelor.XClassify.CLIX.Config.VotingResult.Covariance();
                // Only slot 0, for Id, is ever checked; the text value is tracked by
                // __ValueSpecified alone.
                bool[] paramsRead = new bool[2];
                while (this.Reader.MoveToNextAttribute()) {
                    if ((((paramsRead[0] == false) 
                                && ((this.Reader.LocalName == this.id4_Id) 
                                && (this.Reader.NamespaceURI == this.id5_Item))) == true)) {
                        o.__Id = System.Xml.XmlConvert.ToInt32(this.Reader.Value);
                        o.__IdSpecified = true;
                        paramsRead[0] = true;
                    }
                    else if ((this.IsXmlnsAttribute(this.Reader.Name) == false)) {
                        this.UnknownNode(o, ":Id");
                    }
                }
                this.Reader.MoveToElement();
                if ((this.Reader.IsEmptyElement == true)) {
                    this.Reader.Skip();
                    return o;
                }
                this.Reader.ReadStartElement();
                this.Reader.MoveToContent();
                int whileIterations3 = 0;
                int readerCount3 = this.ReaderCount;
                while (((this.Reader.NodeType != System.Xml.XmlNodeType.EndElement) 
                            && (this.Reader.NodeType != System.Xml.XmlNodeType.None))) {
                    // A child element inside Covariance is passed to UnknownNode; only character
                    // content contributes to the value.
                    if ((this.Reader.NodeType == System.Xml.XmlNodeType.Element)) {
                        this.UnknownNode(o, "");
                    }
                    else if ((((this.Reader.NodeType == System.Xml.XmlNodeType.Text) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.CDATA)) 
                                || ((this.Reader.NodeType == System.Xml.XmlNodeType.Whitespace) 
                                || (this.Reader.NodeType == System.Xml.XmlNodeType.SignificantWhitespace)))) {
                        // ReadString gathers the adjacent text and CDATA into one string before
                        // parsing. For example, text 0.25 gives __Value 0.25 and sets
                        // __ValueSpecified.
                        o.__ValueSpecified = true;
                        o.__Value = System.Xml.XmlConvert.ToDouble(this.Reader.ReadString());
                    }
                    else {
                        this.UnknownNode(o, "");
                    }
                    this.Reader.MoveToContent();
                    this.CheckReaderCount(ref whileIterations3, ref readerCount3);
                }
                this.ReadEndElement();
                return o;
            }
            
            /// <summary>
            /// Left empty, so this reader registers no per-type callbacks.
            /// </summary>
            protected override void InitCallbacks() {
            }
            
            /// <summary>
            /// Must run before any Read method. Each Add returns the NameTable's single stored
            /// instance of that string, the same table the reader uses for LocalName and
            /// NamespaceURI, so the checks in the ReadN methods compare against the reader's own
            /// atoms.
            /// </summary>
            protected override void InitIDs() {
                this.id14_DocCount = this.Reader.NameTable.Add("DocCount");
                this.id9_Hits = this.Reader.NameTable.Add("Hits");
                this.id17_RestConfidence = this.Reader.NameTable.Add("RestConfidence");
                this.id15_HitCount = this.Reader.NameTable.Add("HitCount");
                this.id8_Class = this.Reader.NameTable.Add("Class");
                this.id13_Covariance = this.Reader.NameTable.Add("Covariance");
                this.id10_Rejects = this.Reader.NameTable.Add("Rejects");
                this.id7_Engine = this.Reader.NameTable.Add("Engine");
                this.id16_MatchCount = this.Reader.NameTable.Add("MatchCount");
                this.id5_Item = this.Reader.NameTable.Add("");
                this.id3_Classifier = this.Reader.NameTable.Add("Classifier");
                this.id6_Name = this.Reader.NameTable.Add("Name");
                this.id11_Substitutions = this.Reader.NameTable.Add("Substitutions");
                this.id12_Confidence = this.Reader.NameTable.Add("Confidence");
                this.id2_Item = this.Reader.NameTable.Add("http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd");
                this.id1_VotingResult = this.Reader.NameTable.Add("VotingResult");
                this.id4_Id = this.Reader.NameTable.Add("Id");
            }
        }
        
        /// <remarks/>
        internal class XmlSerializerContract : System.Xml.Serialization.XmlSerializerImplementation {
            
            /// <summary>
            /// Lookup tables built lazily. Each is created on the first access to its property and
            /// reused on later accesses.
            /// </summary>
            private System.Collections.Hashtable readMethods = null;
            
            private System.Collections.Hashtable writeMethods = null;
            
            private System.Collections.Hashtable typedSerializers = null;
            
            /// <summary>
            /// Returns a new BaseReader on each access, so separate callers never share reader
            /// state.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationReader Reader {
                get {
                    return new VotingResultSerializer.BaseReader();
                }
            }
            
            /// <summary>
            /// Returns a new BaseWriter on each access, for the same reason as Reader.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializationWriter Writer {
                get {
                    return new VotingResultSerializer.BaseWriter();
                }
            }
            
            /// <summary>
            /// Maps the single type key to the root read method's name. The table is built in a
            /// local first and stored only if the field is still null, so a table stored earlier is
            /// kept.
            /// </summary>
            public override System.Collections.Hashtable ReadMethods {
                get {
                    if ((this.readMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Uses the same key string as WriteMethods and TypedSerializers, so one
                        // key finds the matching entry in all three tables.
                        _tmp["Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult:http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:VotingResult:False:"] = "Read6_VotingResult";
                        if ((this.readMethods == null)) {
                            this.readMethods = _tmp;
                        }
                    }
                    return this.readMethods;
                }
            }
            
            public override System.Collections.Hashtable WriteMethods {
                get {
                    if ((this.writeMethods == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Same key as ReadMethods, here mapped to the root write method
                        // Write6_VotingResult.
                        _tmp["Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult:http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:VotingResult:False:"] = "Write6_VotingResult";
                        if ((this.writeMethods == null)) {
                            this.writeMethods = _tmp;
                        }
                    }
                    return this.writeMethods;
                }
            }
            
            public override System.Collections.Hashtable TypedSerializers {
                get {
                    if ((this.typedSerializers == null)) {
                        System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
                        // Hashtable.Add would throw on a duplicate key, but the table is new and
                        // gets only this one entry.
                        _tmp.Add("Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult:http://schema.zendelor.de/XClassify/CLIX/VotingResult.xsd:VotingResult:False:", new VotingResultSerializer());
                        if ((this.typedSerializers == null)) {
                            this.typedSerializers = _tmp;
                        }
                    }
                    return this.typedSerializers;
                }
            }
            
            /// <summary>
            /// Exact type match only, so a subclass of VotingResult gives false.
            /// </summary>
            public override bool CanSerialize(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult))) {
                    return true;
                }
                return false;
            }
            
            /// <summary>
            /// Returns a new VotingResultSerializer with no injected reader or writer. Any other
            /// type, including a subclass of VotingResult, gets null.
            /// </summary>
            public override System.Xml.Serialization.XmlSerializer GetSerializer(System.Type type) {
                if ((type == typeof(Zendelor.XClassify.CLIX.Config.VotingResult.VotingResult))) {
                    return new VotingResultSerializer();
                }
                return null;
            }
        }
    }
}
