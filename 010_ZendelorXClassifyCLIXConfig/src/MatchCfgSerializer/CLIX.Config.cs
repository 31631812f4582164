/*
 * Maps several XML configuration and result documents onto .NET types and supplies the hooks used
 * to read them. For MatchCfg documents, a reader subclass raises events as objects finish
 * deserializing, and a writer subclass exposes a single typed entry point. The TokenMatchInfo
 * types form a tree: a root holds Words and XTokens, each XToken holds Match items, and each Match
 * holds MatchFragment boxes. Each schema element lives in a public field with a double-underscore
 * prefix that carries the XmlSerializer attributes, and it is paired with an ignored property that
 * either creates collections lazily or sets a matching "Specified" flag. Also declared here are an
 * engine interface that returns TokenMatchInfo results, the schema namespace constants and the
 * typed handler delegates used by the serializer events.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchCfgSerializer {
    using System;
    
    /// <summary>
    /// Extends the base reader so that callers can watch objects as they are read. Each override
    /// lets the base class build the object completely and only then passes it to any subscribers,
    /// so a handler sees the finished object and can inspect or change it before the reader returns
    /// it to its own caller.
    /// </summary>
    internal class MatchCfgReader : MatchCfgSerializer.BaseReader {
        
        /// <summary>
        /// Backing delegate for the MatchCfgDeserialized event; it is null while nobody is
        /// subscribed, which is why the read override checks it before invoking.
        /// </summary>
        private MatchCfgDeserializedHandler matchCfgDeserializedHandler;
        
        /// <summary>
        /// Backing delegate for the ClassifierDeserialized event, combined and removed by the
        /// accessors below and read by the Read2_Classifier override.
        /// </summary>
        private ClassifierDeserializedHandler classifierDeserializedHandler;
        
        /// <summary>
        /// The base read runs first, so subscribers are invoked only after the whole MatchCfg
        /// subtree has been read, and they receive whatever the base returned. An exception thrown
        /// by a handler is not caught here, so it ends the read.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg Read3_MatchCfg(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg matchCfg = base.Read3_MatchCfg(isNullable, checkType);
            // Invoking a multicast delegate calls each subscriber in the order it was added.
            if ((matchCfgDeserializedHandler != null)) {
                matchCfgDeserializedHandler(matchCfg);
            }
            return matchCfg;
        }
        
        /// <summary>
        /// Same pattern as the MatchCfg override, but it fires once per Classifier the base reader
        /// builds, so a document with three classifiers raises the event three times.
        /// </summary>
        protected override Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier Read2_Classifier(bool isNullable, bool checkType) {
            Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier classifier = base.Read2_Classifier(isNullable, checkType);
            if ((classifierDeserializedHandler != null)) {
                classifierDeserializedHandler(classifier);
            }
            return classifier;
        }
        
        /// <summary>
        /// Typed entry point for callers. The cast turns the base method's result into a MatchCfg,
        /// and it throws InvalidCastException if that result is a non-null object of another type.
        /// </summary>
        internal Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg Read() {
            return ((Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg)(this.Read4_MatchCfg()));
        }
        
        /// <summary>
        /// Explicit add and remove accessors keep the subscriber list in the private field, so the
        /// read overrides can call it directly.
        /// </summary>
        public event MatchCfgDeserializedHandler MatchCfgDeserialized {
            // Synchronized makes each accessor lock on the reader instance, so concurrent
            // subscribe and unsubscribe calls cannot lose each other's delegates while combining.
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.matchCfgDeserializedHandler = ((MatchCfgDeserializedHandler)(System.Delegate.Combine(this.matchCfgDeserializedHandler, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                // Delegate.Remove drops the last matching occurrence of the handler and returns
                // null once the list is empty, which returns the event to its unsubscribed state.
                this.matchCfgDeserializedHandler = ((MatchCfgDeserializedHandler)(System.Delegate.Remove(this.matchCfgDeserializedHandler, value)));
            }
        }
        
        /// <summary>
        /// Event raised once for each Classifier read. The accessors follow the same locking and
        /// combining rules as the MatchCfg event.
        /// </summary>
        public event ClassifierDeserializedHandler ClassifierDeserialized {
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add {
                this.classifierDeserializedHandler = ((ClassifierDeserializedHandler)(System.Delegate.Combine(this.classifierDeserializedHandler, value)));
            }
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove {
                this.classifierDeserializedHandler = ((ClassifierDeserializedHandler)(System.Delegate.Remove(this.classifierDeserializedHandler, value)));
            }
        }
    }
    
    /// <summary>
    /// Writer counterpart that hides the numbered base method behind a typed Write call.
    /// </summary>
    internal class MatchCfgWriter : MatchCfgSerializer.BaseWriter {
        
        /// <summary>
        /// Forwards the MatchCfg unchanged to the base writer's top-level write method.
        /// </summary>
        internal void Write(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg value) {
            this.Write4_MatchCfg(value);
        }
    }
}
namespace Zendelor.XClassify.CLIX.Config.TokenMatchInfo {
    using System.Xml.Serialization;
    using System.Collections;
    using System.ComponentModel;
    using System;
    using System.Xml.Schema;
    
    /// <summary>
    /// Typed wrapper over ArrayList for MatchFragment items. It is the collection type that
    /// Match.__MatchFragmentCollection serializes, one element per item.
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class MatchFragmentCollection : System.Collections.ArrayList {
        
        /// <summary>
        /// Returns the argument rather than the index so calls can be chained, for example
        /// configuring a fragment that was just added.
        /// </summary>
        public MatchFragment Add(MatchFragment obj) {
            // The object cast selects ArrayList.Add(object). Without it the call would resolve to
            // this same typed overload and recurse until the stack overflowed.
            this.Add(((object)(obj)));
            return obj;
        }
        
        /// <summary>
        /// Creates a fragment with its constructor defaults (Text empty, all box flags set),
        /// appends it and returns it so that the caller can fill in values.
        /// </summary>
        public MatchFragment Add() {
            return this.Add(new MatchFragment());
        }
        
        /// <summary>
        /// The object cast routes the call to ArrayList.Insert; an index below zero or above Count
        /// throws ArgumentOutOfRangeException.
        /// </summary>
        public void Insert(int index, MatchFragment obj) {
            this.Insert(index, ((object)(obj)));
        }
        
        /// <summary>
        /// Casting to object reaches ArrayList.Remove, which removes only the first element equal
        /// to obj and does nothing when obj is absent.
        /// </summary>
        public void Remove(MatchFragment obj) {
            this.Remove(((object)(obj)));
        }
        
        /// <summary>
        /// Hides the untyped ArrayList indexer with a typed one.
        /// </summary>
        public MatchFragment this[int index] {
            get {
                // The cast throws InvalidCastException if a different type was stored through the
                // untyped ArrayList members, because those members accept any object.
                return ((MatchFragment)(base[index]));
            }
            set {
                base[index] = value;
            }
        }
    }
    
    /// <summary>
    /// Typed ArrayList wrapper for WordToken items that Words serializes. Its Add, Insert and
    /// Remove methods use the same object casts as MatchFragmentCollection to avoid calling
    /// themselves.
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class WordTokenCollection : System.Collections.ArrayList {
        
        public WordToken Add(WordToken obj) {
            this.Add(((object)(obj)));
            return obj;
        }
        
        /// <summary>
        /// Appends a WordToken built with its defaults (Id 0 but marked as specified, Word empty)
        /// and returns it.
        /// </summary>
        public WordToken Add() {
            return this.Add(new WordToken());
        }
        
        public void Insert(int index, WordToken obj) {
            this.Insert(index, ((object)(obj)));
        }
        
        public void Remove(WordToken obj) {
            this.Remove(((object)(obj)));
        }
        
        public WordToken this[int index] {
            get {
                return ((WordToken)(base[index]));
            }
            set {
                base[index] = value;
            }
        }
    }
    
    /// <summary>
    /// Typed ArrayList wrapper for the Match items that each XToken holds; it follows the same
    /// casting rules as the other collection wrappers.
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class MatchCollection : System.Collections.ArrayList {
        
        public Match Add(Match obj) {
            this.Add(((object)(obj)));
            return obj;
        }
        
        public Match Add() {
            return this.Add(new Match());
        }
        
        public void Insert(int index, Match obj) {
            this.Insert(index, ((object)(obj)));
        }
        
        public void Remove(Match obj) {
            this.Remove(((object)(obj)));
        }
        
        public Match this[int index] {
            get {
                return ((Match)(base[index]));
            }
            set {
                base[index] = value;
            }
        }
    }
    
    /// <summary>
    /// Typed ArrayList wrapper for XToken items, reached through XTokens.XTokenCollection.
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class XTokenCollection : System.Collections.ArrayList {
        
        public XToken Add(XToken obj) {
            this.Add(((object)(obj)));
            return obj;
        }
        
        public XToken Add() {
            return this.Add(new XToken());
        }
        
        public void Insert(int index, XToken obj) {
            this.Insert(index, ((object)(obj)));
        }
        
        public void Remove(XToken obj) {
            this.Remove(((object)(obj)));
        }
        
        public XToken this[int index] {
            get {
                return ((XToken)(base[index]));
            }
            set {
                base[index] = value;
            }
        }
    }
    
    /// <summary>
    /// Typed ArrayList wrapper for BoundingBox items that a WordToken holds. Because MatchFragment
    /// derives from BoundingBox, the typed Add overload also accepts fragments.
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class BoundingBoxCollection : System.Collections.ArrayList {
        
        public BoundingBox Add(BoundingBox obj) {
            this.Add(((object)(obj)));
            return obj;
        }
        
        public BoundingBox Add() {
            return this.Add(new BoundingBox());
        }
        
        public void Insert(int index, BoundingBox obj) {
            this.Insert(index, ((object)(obj)));
        }
        
        public void Remove(BoundingBox obj) {
            this.Remove(((object)(obj)));
        }
        
        public BoundingBox this[int index] {
            get {
                return ((BoundingBox)(base[index]));
            }
            set {
                base[index] = value;
            }
        }
    }
    
    /// <summary>
    /// One match found for an XToken, with a page, a row, the matched word and the fragments that
    /// make it up. The double-underscore fields are the serialized form, and the properties with
    /// the same names minus the prefix are the intended API.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="Match", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class Match {
        
        /// <summary>
        /// Has no container element: each fragment is written as its own MatchFragment element
        /// directly under Match. A null field and an empty collection therefore both produce no
        /// fragment elements.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("MatchFragment", typeof(MatchFragment), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public MatchFragmentCollection __MatchFragmentCollection;
        
        /// <summary>
        /// XmlSerializer writes this value type only while __PageSpecified is true, because of the
        /// field naming convention that pairs the two.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Page", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Page;
        
        /// <summary>
        /// Follows XmlSerializer's "Specified" convention: when false, Page is left out on write,
        /// and on read it is set to true when the element is present. Being ignored itself, it
        /// never appears in the XML.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __PageSpecified;
        
        /// <summary>
        /// With IsNullable false, a null string is left out rather than written with xsi:nil. The
        /// constructor's empty string makes it appear as an empty element instead.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Word", DataType="string", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string __Word;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="RowId", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __RowId;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __RowIdSpecified;

        /// <summary>The match's full XToken type (written by the newer schema the configurator's views read); left out when null.</summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="FullType", DataType="string", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        public string FullType;
        
        /// <summary>
        /// XmlIgnore on this and the other wrapper properties keeps the serializer from writing
        /// each element a second time, since it would otherwise serialize both the public field and
        /// the read/write property.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public MatchFragmentCollection MatchFragmentCollection {
            get {
                // Lazy creation means this getter never returns null. The field stays null until
                // the getter is first read, which does not change the output because an empty
                // collection writes no elements either.
                if ((this.__MatchFragmentCollection == null)) {
                    this.__MatchFragmentCollection = new MatchFragmentCollection();
                }
                return this.__MatchFragmentCollection;
            }
            set {
                this.__MatchFragmentCollection = value;
            }
        }

        /// <summary>
        /// Setting Page through this property also marks it as specified, so any value assigned
        /// here, including 0, is written out.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Page {
            get {
                return this.__Page;
            }
            set {
                this.__Page = value;
                this.__PageSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Word {
            get {
                return this.__Word;
            }
            set {
                this.__Word = value;
            }
        }

        /// <summary>
        /// Works like Page: assigning a row id marks it as specified so it is serialized.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int RowId {
            get {
                return this.__RowId;
            }
            set {
                this.__RowId = value;
                this.__RowIdSpecified = true;
            }
        }
        
        /// <summary>
        /// Using the setters rather than the fields means Page and RowId start as -1 with both
        /// flags true. A new Match therefore serializes Page and RowId as -1 and Word as an empty
        /// element unless the caller overrides them.
        /// </summary>
        public Match() {
            this.Page = -1;
            this.Word = System.String.Empty;
            this.RowId = -1;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// One word in the document's word list, with an id, its text and the boxes where it occurs.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="WordToken", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class WordToken {
        
        /// <summary>
        /// Each box is written as a BoundingBox element directly under the word element; no wrapper
        /// element is used.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("BoundingBox", typeof(BoundingBox), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public BoundingBoxCollection __BoundingBoxCollection;
        
        /// <summary>
        /// Its Specified flag is set to true by the constructor, so the id is always written unless
        /// that flag is cleared, even when it keeps its default value of 0.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Id", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Id;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __IdSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Word", DataType="string", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string __Word;
        
        /// <summary>
        /// Never returns null, because a missing list is created on first access and kept in the
        /// backing field.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public BoundingBoxCollection BoundingBoxCollection {
            get {
                if ((this.__BoundingBoxCollection == null)) {
                    this.__BoundingBoxCollection = new BoundingBoxCollection();
                }
                return this.__BoundingBoxCollection;
            }
            set {
                this.__BoundingBoxCollection = value;
            }
        }

        /// <summary>
        /// Assigning Id sets __IdSpecified as well; because the constructor already sets the flag,
        /// this mainly matters after a caller has cleared it.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Id {
            get {
                return this.__Id;
            }
            set {
                this.__Id = value;
                this.__IdSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Word {
            get {
                return this.__Word;
            }
            set {
                this.__Word = value;
            }
        }
        
        /// <summary>
        /// The constructor sets the flag field directly instead of assigning Id, so __Id keeps its
        /// default of 0 while still being marked for output.
        /// </summary>
        public WordToken() {
            this.__IdSpecified = true;
            this.Word = System.String.Empty;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// One token evaluated by an engine: its numeric id, a numeric type and the matches found for
    /// it.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="XToken", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class XToken {
        
        /// <summary>
        /// Because the constructor marks it as specified, a new XToken writes an XTokenId of 0
        /// until it is assigned.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="XTokenId", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __XTokenId;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __XTokenIdSpecified;
        
        /// <summary>
        /// Each match is written as a Match element directly inside the XToken element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Match", typeof(Match), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public MatchCollection __MatchCollection;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Type", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Type;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __TypeSpecified;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int XTokenId {
            get {
                return this.__XTokenId;
            }
            set {
                this.__XTokenId = value;
                this.__XTokenIdSpecified = true;
            }
        }

        /// <summary>
        /// Like the other collection properties, it creates an empty MatchCollection the first time
        /// it is read.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public MatchCollection MatchCollection {
            get {
                if ((this.__MatchCollection == null)) {
                    this.__MatchCollection = new MatchCollection();
                }
                return this.__MatchCollection;
            }
            set {
                this.__MatchCollection = value;
            }
        }

        /// <summary>
        /// Assigning Type sets __TypeSpecified; the constructor has already set that flag, so the
        /// default of 0 is written too.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Type {
            get {
                return this.__Type;
            }
            set {
                this.__Type = value;
                this.__TypeSpecified = true;
            }
        }
        
        /// <summary>
        /// Both flags are set directly, so XTokenId and Type are serialized even while they hold 0.
        /// </summary>
        public XToken() {
            this.__XTokenIdSpecified = true;
            this.__TypeSpecified = true;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// Six integer fields with Specified flags, each written as its own element in the order the
    /// fields are declared: Page, Reco, Left, Right, Top, Bottom.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="BoundingBox", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class BoundingBox {
        
        /// <summary>
        /// Every Specified flag in this class starts as true (see the constructor), so all six
        /// values are written unless the caller clears a flag.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Page", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Page;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __PageSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Reco", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Reco;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __RecoSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Left", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Left;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __LeftSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Right", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Right;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __RightSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Top", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Top;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __TopSpecified;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Bottom", DataType="int", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Bottom;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __BottomSpecified;
        
        /// <summary>
        /// The setters of all six properties set their own Specified flag in the same way, so
        /// assigning a value always marks that value for output.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Page {
            get {
                return this.__Page;
            }
            set {
                this.__Page = value;
                this.__PageSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Reco {
            get {
                return this.__Reco;
            }
            set {
                this.__Reco = value;
                this.__RecoSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Left {
            get {
                return this.__Left;
            }
            set {
                this.__Left = value;
                this.__LeftSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Right {
            get {
                return this.__Right;
            }
            set {
                this.__Right = value;
                this.__RightSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Top {
            get {
                return this.__Top;
            }
            set {
                this.__Top = value;
                this.__TopSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Bottom {
            get {
                return this.__Bottom;
            }
            set {
                this.__Bottom = value;
                this.__BottomSpecified = true;
            }
        }
        
        /// <summary>
        /// All six flags are set directly, so a new box serializes as six zero-valued elements;
        /// MatchFragment inherits the same defaults.
        /// </summary>
        public BoundingBox() {
            this.__PageSpecified = true;
            this.__RecoSpecified = true;
            this.__LeftSpecified = true;
            this.__RightSpecified = true;
            this.__TopSpecified = true;
            this.__BottomSpecified = true;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// Wraps an XTokenCollection so that the root element's XTokens child holds one XToken element
    /// per item, and also exposes a small list API.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="XTokens", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class XTokens {
        
        /// <summary>
        /// Only this field is serialized; Count and the indexer are ignored, and the class defines
        /// no other data.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("XToken", typeof(XToken), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public XTokenCollection __XTokenCollection;
        
        /// <summary>
        /// DispId -4 is the standard COM identifier for a new enumerator, so COM clients can
        /// enumerate this object. In C#, the public GetEnumerator also lets foreach iterate it
        /// directly.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        public System.Collections.IEnumerator GetEnumerator() {
            return this.XTokenCollection.GetEnumerator();
        }
        
        /// <summary>
        /// Delegates to the typed Add, which creates the list if needed and returns the same XToken
        /// that was passed in.
        /// </summary>
        public XToken Add(XToken obj) {
            return this.XTokenCollection.Add(obj);
        }
        
        /// <summary>
        /// Read-only typed access; an index outside 0 to Count-1 throws ArgumentOutOfRangeException
        /// from the underlying ArrayList.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public XToken this[int index] {
            get {
                return this.XTokenCollection[index];
            }
        }
        
        /// <summary>
        /// Reading Count creates the backing list if it is missing, so an empty XTokens reports 0
        /// rather than throwing.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Count {
            get {
                return this.XTokenCollection.Count;
            }
        }
        
        /// <summary>
        /// Clearing creates the list first if needed and leaves it empty and non-null.
        /// </summary>
        public void Clear() {
            this.XTokenCollection.Clear();
        }
        
        /// <summary>
        /// Looks up the item by position and then removes it by value, returning the XToken so the
        /// caller can keep it.
        /// </summary>
        public XToken Remove(int index) {
            XToken item = this.XTokenCollection[index];
            this.XTokenCollection.Remove(item);
            return item;
        }
        
        /// <summary>
        /// Casting to ArrayList reaches the untyped Remove, so any object can be passed; one that
        /// is not in the list is ignored.
        /// </summary>
        public void Remove(object obj) {
            ((System.Collections.ArrayList)(this.XTokenCollection)).Remove(obj);
        }
        
        /// <summary>
        /// The getter replaces a null backing field with an empty collection, so every member of
        /// XTokens that goes through it works on a fresh instance.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public XTokenCollection XTokenCollection {
            get {
                if ((this.__XTokenCollection == null)) {
                    this.__XTokenCollection = new XTokenCollection();
                }
                return this.__XTokenCollection;
            }
            set {
                this.__XTokenCollection = value;
            }
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// List wrapper for word tokens, with the same members and behaviour as XTokens but over a
    /// WordTokenCollection.
    /// </summary>
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="Words", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class Words {
        
        /// <summary>
        /// Each item is written as an element named Word rather than WordToken, and WordToken in
        /// turn has its own child element named Word that holds the text.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Word", typeof(WordToken), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public WordTokenCollection __WordCollection;
        
        /// <summary>
        /// DispId -4 marks this as the COM enumerator, and the public GetEnumerator also supports
        /// foreach.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        public System.Collections.IEnumerator GetEnumerator() {
            return WordCollection.GetEnumerator();
        }
        
        public WordToken Add(WordToken obj) {
            return WordCollection.Add(obj);
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public WordToken this[int index] {
            get {
                return WordCollection[index];
            }
        }
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Count {
            get {
                return WordCollection.Count;
            }
        }
        
        public void Clear() {
            WordCollection.Clear();
        }
        
        /// <summary>
        /// Removes by value after a positional lookup, so an invalid index throws before anything
        /// is removed.
        /// </summary>
        public WordToken Remove(int index) {
            WordToken item = WordCollection[index];
            WordCollection.Remove(item);
            return item;
        }
        
        /// <summary>
        /// Uses the untyped ArrayList Remove, so passing an object that is not a WordToken, or one
        /// that is not in the list, changes nothing.
        /// </summary>
        public void Remove(object obj) {
            ((System.Collections.ArrayList)(WordCollection)).Remove(obj);
        }
        
        /// <summary>
        /// Lazily creates the word list; all other members of Words reach the list through this
        /// property.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public WordTokenCollection WordCollection {
            get {
                if ((this.__WordCollection == null)) {
                    this.__WordCollection = new WordTokenCollection();
                }
                return this.__WordCollection;
            }
            set {
                this.__WordCollection = value;
            }
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    /// <summary>
    /// A BoundingBox with the fragment's text added. It inherits the six coordinate elements and
    /// their Specified flags, and the base fields are written before Text.
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="MatchFragment", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd")]
    public class MatchFragment : BoundingBox {
        
        /// <summary>
        /// Because IsNullable is false, a null Text is omitted; the constructor's empty string
        /// produces an empty Text element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Text", DataType="string", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string __Text;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Text {
            get {
                return this.__Text;
            }
            set {
                this.__Text = value;
            }
        }
        
        /// <summary>
        /// The base constructor runs first and sets all six box flags, then this one sets Text to
        /// an empty string.
        /// </summary>
        public MatchFragment() {
            this.Text = System.String.Empty;
        }
        
        /// <summary>
        /// The new modifier hides the base method rather than overriding it, so a MatchFragment
        /// held in a BoundingBox variable runs only the base version.
        /// </summary>
        public new void MakeSchemaCompliant() {
            base.MakeSchemaCompliant();
        }
    }
    
    /// <summary>
    /// Root element of a token match document, holding a Words section and an XTokens section.
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("TokenMatchInfo", Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false)]
    [System.SerializableAttribute()]
    public class TokenMatchInfo {
        
        /// <summary>
        /// Single Words element. Unlike the collections, a null field here means the element is
        /// left out entirely, while a non-null but empty Words is written as an empty element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute("Words", typeof(Words), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public Words __Words;
        
        [System.Xml.Serialization.XmlElementAttribute("XTokens", typeof(XTokens), Namespace="http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified)]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public XTokens __XTokens;
        
        /// <summary>
        /// Reading this property creates the Words object, which from then on makes the serializer
        /// write a Words element even if it holds no words.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public Words Words {
            get {
                if ((this.__Words == null)) {
                    this.__Words = new Words();
                }
                return this.__Words;
            }
            set {
                this.__Words = value;
            }
        }

        /// <summary>
        /// Like Words, reading this property sets the field, so an XTokens element is written after
        /// that point.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public XTokens XTokens {
            get {
                if ((this.__XTokens == null)) {
                    this.__XTokens = new XTokens();
                }
                return this.__XTokens;
            }
            set {
                this.__XTokens = value;
            }
        }
        
        /// <summary>
        /// Reaching both sections through their properties creates any that are missing, so after
        /// this call the document always writes both Words and XTokens elements.
        /// </summary>
        public void MakeSchemaCompliant() {
            this.Words.MakeSchemaCompliant();
            this.XTokens.MakeSchemaCompliant();
        }
    }
}
namespace Zendelor.XClassify.CLIX.Config {
    using Zendelor.XClassify.CLIX.Config.XToken;
    
    /// <summary>
    /// Contract for a pluggable engine that evaluates tokens, identified by integer handles,
    /// against page images, page fingerprints and the document's free text as byte data.
    /// </summary>
    public interface ICustomXTokenEngine {
        
        /// <summary>
        /// Returns the descriptor type from the imported XToken namespace, which is separate from
        /// the TokenMatchInfo.XToken class.
        /// </summary>
        IXTokenTypeDescriptor GetEngineTypeDescriptor();
        
        string Name {
            get;
        }
        
        /// <summary>
        /// Read-only flag; the interface itself defines no way to set or clear it.
        /// </summary>
        bool IsDirty {
            get;
        }
        
        /// <summary>
        /// Takes a single handle and returns one int per call. The page arrays are jagged, with one
        /// byte array per page.
        /// </summary>
        int EvalXToken(int xtokenHandle, byte[][] pageImages, byte[][] pageFingerprints, byte[] docFreeText);
        
        /// <summary>
        /// Batch form of EvalXToken that takes an array of handles and returns an array of ints.
        /// </summary>
        int[] EvalXTokens(int[] xtokenHandles, byte[][] pageImages, byte[][] pageFingerprints, byte[] docFreeText);
        
        /// <summary>
        /// Like EvalXToken but also returns a TokenMatchInfo through an out parameter, so an
        /// implementation must assign it on every path that returns normally. The class is written
        /// with its namespace prefix because TokenMatchInfo names both a namespace and the class
        /// inside it.
        /// </summary>
        int EvalXTokenInfo(int xtokenHandle, byte[][] pageImages, byte[][] pageFingerprints, byte[] docFreeText, out TokenMatchInfo.TokenMatchInfo matchInfo);
        
        /// <summary>
        /// Batch form with details: many handles in, one int array out, and a single TokenMatchInfo
        /// out for the whole call.
        /// </summary>
        int[] EvalXTokensInfo(int[] xtokenHandles, byte[][] pageImages, byte[][] pageFingerprints, byte[] docFreeText, out TokenMatchInfo.TokenMatchInfo matchInfo);
        
        /// <summary>
        /// Returns an array of names, and CreateXTokens takes an array of names as its input.
        /// </summary>
        string[] CreateXTokenNames();
        
        /// <summary>
        /// Takes token names as input and returns nothing, so any handles it creates are not
        /// returned by this method.
        /// </summary>
        void CreateXTokens(string[] xtokenNames);
    }
}
namespace Zendelor.XClassify.CLIX.Config.ClusterCfg {
    /// <summary>
    /// Holds the ClusterCfg schema namespace as a constant.
    /// </summary>
    public struct Declarations {
        
        /// <summary>
        /// A const is copied into every assembly that uses it at compile time, so changing this
        /// value requires rebuilding those callers. XML namespace names are compared as exact
        /// strings, so the letter case here matters.
        /// </summary>
        public const string SchemaVersion = "http://schema.vendor.example/XClassify/CLIX/ClusterCfg.xsd";
    }
}
namespace Zendelor.XClassify.CLIX.Config.ClusterCfgSerializer {

    using Zendelor.XClassify.CLIX.Config.ClusterCfg;

    /// <summary>
    /// Callback type for a ClusterCfg object that has just been deserialized, in the same shape as
    /// the MatchCfg handlers used by the reader above.
    /// </summary>
    public delegate void ClusterCfgDeserializedHandler(Zendelor.XClassify.CLIX.Config.ClusterCfg.ClusterCfg clusterCfg);
}
namespace Zendelor.XClassify.CLIX.Config.CustomRules {
    
    /// <summary>
    /// Holds the CustomRule schema namespace; as a const it is inlined into every caller.
    /// </summary>
    public struct Declarations {
        
        public const string SchemaVersion = "http://schema.vendor.example/xclassify/config/CustomRule.xsd";
    }
}
namespace Zendelor.XClassify.CLIX.Config.CustomRulesSerializer {

    using Zendelor.XClassify.CLIX.Config.CustomRules;

    /// <summary>
    /// Callback types for the CustomRules serializer, one per element type, each taking the object
    /// that was just read.
    /// </summary>
    public delegate void ArgDeserializedHandler(Zendelor.XClassify.CLIX.Config.CustomRules.Arg arg);

    public delegate void CustomRuleDeserializedHandler(Zendelor.XClassify.CLIX.Config.CustomRules.CustomRule customRule);
}
namespace Zendelor.XClassify.CLIX.Config.MatchCfg {
    
    public struct Declarations {
        
        /// <summary>
        /// Namespace string for MatchCfg documents; it is compared exactly, like the other schema
        /// constants.
        /// </summary>
        public const string SchemaVersion = "http://schema.vendor.example/xclassify/config/MatchCfg.xsd";
    }
}
namespace Zendelor.XClassify.CLIX.Config.MatchCfgSerializer {

    using Zendelor.XClassify.CLIX.Config.MatchCfg;

    /// <summary>
    /// The handler types used by MatchCfgReader's events. Each one receives the finished object
    /// before the read returns it.
    /// </summary>
    public delegate void ClassifierDeserializedHandler(Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier classifier);

    public delegate void MatchCfgDeserializedHandler(Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg matchCfg);
}
namespace Zendelor.XClassify.CLIX.Config.MatchResult {
    
    public struct Declarations {
        
        public const string SchemaVersion = "http://schema.vendor.example/XClassify/CLIX/MatchResult.xsd";
    }
}
namespace Zendelor.XClassify.CLIX.Config.MatchResultSerializer {

    using Zendelor.XClassify.CLIX.Config.MatchResult;

    /// <summary>
    /// This type has the same name as the MatchCfgSerializer handler but takes a MatchResult
    /// Classifier, so code that imports both namespaces must qualify it.
    /// </summary>
    public delegate void ClassifierDeserializedHandler(Zendelor.XClassify.CLIX.Config.MatchResult.Classifier classifier);

    public delegate void MatchItemDeserializedHandler(Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem matchItem);

    public delegate void MatchResultDeserializedHandler(Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult);
}
namespace Zendelor.XClassify.CLIX.Config.TokenMatchInfo {
    
    public struct Declarations {
        
        /// <summary>
        /// The same namespace string that every XmlType, XmlElement and XmlRoot attribute on the
        /// TokenMatchInfo types uses, so it identifies the elements those classes read and write.
        /// </summary>
        public const string SchemaVersion = "http://schema.vendor.example/xclassify/config/TokenMatchInfo.xsd";
    }
}
namespace Zendelor.XClassify.CLIX.Config.TokenMatchInfoSerializer {

    using Zendelor.XClassify.CLIX.Config.TokenMatchInfo;

    /// <summary>
    /// One callback type for each TokenMatchInfo class, each receiving the object that was just
    /// deserialized.
    /// </summary>
    public delegate void BoundingBoxDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.BoundingBox boundingBox);

    public delegate void MatchDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.Match match);

    public delegate void MatchFragmentDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.MatchFragment matchFragment);

    public delegate void TokenMatchInfoDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.TokenMatchInfo tokenMatchInfo);

    public delegate void WordTokenDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.WordToken wordToken);

    public delegate void WordsDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.Words words);

    public delegate void XTokenDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.XToken xToken);

    public delegate void XTokensDeserializedHandler(Zendelor.XClassify.CLIX.Config.TokenMatchInfo.XTokens xTokens);
}
namespace Zendelor.XClassify.CLIX.Config.VotingResult {
    
    public struct Declarations {
        
        public const string SchemaVersion = "http://schema.vendor.example/XClassify/CLIX/VotingResult.xsd";
    }
}
namespace Zendelor.XClassify.CLIX.Config.VotingResultSerializer {

    using Zendelor.XClassify.CLIX.Config.VotingResult;

    public delegate void ClassDeserializedHandler(Zendelor.XClassify.CLIX.Config.VotingResult.Class @class);

    public delegate void ClassifierDeserializedHandler(Zendelor.XClassify.CLIX.Config.VotingResult.Classifier classifier);
}
