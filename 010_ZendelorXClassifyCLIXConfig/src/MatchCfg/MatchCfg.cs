/*
 * Maps a MatchCfg XML document to objects that XmlSerializer can read and write: a MatchCfg root
 * holds a list of Classifier entries, and each entry has an Id attribute and Engine and Use child
 * elements. Only the public fields with double-underscore names carry serialization attributes.
 * The matching properties are marked XmlIgnore and just wrap those fields, so code works through
 * the properties while the serializer reads and writes the fields. MatchCfg forwards its list
 * operations to a ClassifierCollection that it creates on first access.
 */
namespace Zendelor.XClassify.CLIX.Config.MatchCfg {
    using System.Xml.Serialization;
    
    
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public class ClassifierCollection : System.Collections.ArrayList {
        
        public new Classifier Add(Classifier obj) {
            base.Add(obj);
            return obj;
        }
        
        /// <summary>
        /// Creates a Classifier with the constructor defaults (empty Engine, with Id and Use marked
        /// specified), appends it and returns it so the caller can fill it in.
        /// </summary>
        public Classifier Add() {
            return this.Add(new Classifier());
        }
        
        public new void Insert(int index, Classifier obj) {
            base.Insert(index, obj);
        }
        
        public new void Remove(Classifier obj) {
            base.Remove(obj);
        }
        
        public new Classifier this[int index] {
            get {
                return ((Classifier)(base[index]));
            }
            set {
                base[index] = value;
            }
        }
    }
    
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlRootAttribute(ElementName="MatchCfg", Namespace="http://schema.zendelor.de/xclassify/config/MatchCfg.xsd", IsNullable=false)]
    public class MatchCfg {
        
        /// <summary>
        /// Because this uses XmlElement rather than XmlArray, each Classifier is written as a
        /// repeated Classifier element directly under MatchCfg, with no wrapping list element.
        /// </summary>
        [System.Xml.Serialization.XmlElementAttribute(typeof(Classifier), ElementName="Classifier", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/xclassify/config/MatchCfg.xsd")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ClassifierCollection __ClassifierCollection ;
        
        /// <summary>
        /// DispId -4 is the COM enumeration id, so COM clients can iterate the classifiers; C#
        /// foreach also works on MatchCfg through this method.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        public System.Collections.IEnumerator GetEnumerator() {
            return this.ClassifierCollection.GetEnumerator();
        }
        
        public Classifier Add(Classifier obj) {
            return this.ClassifierCollection.Add(obj);
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public Classifier this[int index] {
            get {
                return this.ClassifierCollection[index];
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public int Count {
            get {
                return this.ClassifierCollection.Count;
            }
        }
        
        public void Clear() {
            this.ClassifierCollection.Clear();
        }
        
        /// <summary>
        /// Looks up the item at index and then removes it by value. Classifier does not override
        /// Equals, so ArrayList.Remove drops the first slot holding the same instance, which is an
        /// earlier slot if that instance appears there too. An out-of-range index throws before
        /// anything changes.
        /// </summary>
        public Classifier Remove(int index) {
            Classifier obj = this.ClassifierCollection[index];
            this.ClassifierCollection.Remove(obj);
            return obj;
        }
        
        /// <summary>
        /// Goes through ArrayList.Remove, so any object is accepted; an object not in the list
        /// leaves the list unchanged.
        /// </summary>
        public void Remove(object obj) {
            ((System.Collections.ArrayList)(this.ClassifierCollection)).Remove(obj);
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public ClassifierCollection ClassifierCollection {
            get {
                // Created lazily so every accessor above works on a new or deserialized MatchCfg
                // that has no Classifier elements yet; the setter may store null, which the next
                // get replaces with an empty collection.
                if ((__ClassifierCollection == null)) {
                    __ClassifierCollection = new ClassifierCollection();
                }
                return __ClassifierCollection;
            }
            set {
                __ClassifierCollection = value;
            }
        }
        
        public void MakeSchemaCompliant() {
        }
    }
    
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="Classifier", Namespace="http://schema.zendelor.de/xclassify/config/MatchCfg.xsd")]
    public class Classifier {
        
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Id", DataType="int")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public int __Id ;
        
        /// <summary>
        /// XmlSerializer pairs a bool field named after a member plus Specified with that member:
        /// when false, the Id attribute is left out on write, and on read the flag is set true if
        /// the attribute was present.
        /// </summary>
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __IdSpecified ;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Engine", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="string", Namespace="http://schema.zendelor.de/xclassify/config/MatchCfg.xsd")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public string __Engine ;
        
        [System.Xml.Serialization.XmlElementAttribute(ElementName="Use", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, DataType="boolean", Namespace="http://schema.zendelor.de/xclassify/config/MatchCfg.xsd")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __Use ;
        
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool __UseSpecified ;
        
        [System.Xml.Serialization.XmlIgnore]
        public int Id {
            get {
                return this.__Id;
            }
            set {
                // Setting Id through the property also marks it specified so it is written out;
                // assigning __Id directly does not touch the flag.
                this.__Id = value;
                this.__IdSpecified = true;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public string Engine {
            get {
                return this.__Engine;
            }
            set {
                this.__Engine = value;
            }
        }
        
        [System.Xml.Serialization.XmlIgnore]
        public bool Use {
            get {
                return this.__Use;
            }
            set {
                this.__Use = value;
                this.__UseSpecified = true;
            }
        }
        
        /// <summary>
        /// Both Specified flags start true, so a new Classifier writes Id and Use even at their
        /// defaults of 0 and false. Engine starts as an empty string, so it is written as an empty
        /// element rather than omitted as null.
        /// </summary>
        public Classifier() {
            this.__IdSpecified = true;
            this.Engine = System.String.Empty;
            this.__UseSpecified = true;
        }
        
        public void MakeSchemaCompliant() {
        }
    }
}
