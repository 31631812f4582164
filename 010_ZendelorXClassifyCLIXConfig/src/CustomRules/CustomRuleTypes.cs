/*
 * Defines the XmlSerializer object model for a CustomRule XML document. A CustomRule root holds
 * one Arg, and each Arg can nest further Arg elements through an ArgCollection, forming a tree.
 * Serialized data lives in public double-underscore fields. Wrapper properties read and write
 * those fields and also set the matching Specified flags, which decide whether optional attributes
 * are written. Arg also forwards list operations to its child collection, so it can be used
 * directly as a list of sub-args.
 */
namespace Zendelor.XClassify.CLIX.Config.CustomRules
{
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    public partial class ArgCollection : System.Collections.ArrayList
    {
        
        /// <summary>
        /// Returns the same instance it stored, so callers can add and configure an Arg in one
        /// expression.
        /// </summary>
        public Arg Add(Arg obj)
        {
            base.Add(obj);
            return obj;
        }

        public Arg Add()
        {
            // Builds a fresh Arg with the Arg constructor's defaults, appends it and hands it back
            // for filling in.
            return this.Add(new Arg());
        }

        public void Insert(int index, Arg obj)
        {
            base.Insert(index, obj);
        }

        public void Remove(Arg obj)
        {
            base.Remove(obj);
        }
        
        public new Arg this[int index]
        {
            get
            {
                // The cast throws InvalidCastException if something other than an Arg was stored
                // through the untyped ArrayList members.
                return ((Arg)(base[index]));
            }
            set
            {
                base[index] = value;
            }
        }
        
    }
    
    [System.SerializableAttribute()]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Xml.Serialization.XmlTypeAttribute(TypeName="Arg", Namespace="http://schema.zendelor.de/xclassify/config/CustomRule.xsd")]
    public partial class Arg
    {
        #region Serialized fields

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Fct", DataType="string")]
        public string __Fct;

        /// <summary>
        /// Optional attribute: XmlSerializer writes it only while __NegateSpecified is true, and
        /// sets that flag when the attribute is read.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Negate", DataType="boolean")]
        public System.Boolean __Negate;

        /// <summary>
        /// Paired with __Negate by the "Specified" naming convention; XmlIgnore keeps the flag
        /// itself out of the XML.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Boolean __NegateSpecified;

        /// <summary>
        /// Optional like Negate: omitted from output until Conf is assigned through its property or
        /// __ConfSpecified is set.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Conf", DataType="double")]
        public System.Double __Conf;

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.Boolean __ConfSpecified;

        /// <summary>
        /// Each child Arg is written as a repeated qualified "Arg" element directly inside this
        /// one, with no wrapper element.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlElementAttribute(Type=typeof(global::Zendelor.XClassify.CLIX.Config.CustomRules.Arg), ElementName="Arg", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/xclassify/config/CustomRule.xsd")]
        public ArgCollection __ArgCollection;

        /// <summary>
        /// Holds the element's text content, alongside any nested Arg children.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlTextAttribute(DataType="string")]
        public string __Value;

        #endregion

        #region ArrayList-specific methods

        
        /// <summary>
        /// DispId -4 marks the standard COM enumerator, so COM clients can iterate the child args.
        /// </summary>
        [System.Runtime.InteropServices.DispId(-4)]
        public System.Collections.IEnumerator GetEnumerator()
        {
            // Goes through the lazy property, so enumerating an Arg with no children yields
            // nothing instead of throwing.
            return this.ArgCollection.GetEnumerator();
        }

        public Zendelor.XClassify.CLIX.Config.CustomRules.Arg Add(Zendelor.XClassify.CLIX.Config.CustomRules.Arg obj)
        {
            return this.ArgCollection.Add(obj);
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public Zendelor.XClassify.CLIX.Config.CustomRules.Arg this[int index]
        {
            get
            {
                return this.ArgCollection[index];
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public int Count
        {
            get
            {
                return this.ArgCollection.Count;
            }
        }

        public void Clear()
        {
            this.ArgCollection.Clear();
        }

        public Zendelor.XClassify.CLIX.Config.CustomRules.Arg Remove(int index)
        {
            // An index out of range throws from the ArrayList indexer before anything is removed.
            Zendelor.XClassify.CLIX.Config.CustomRules.Arg obj = this.ArgCollection[index];
            // Removal is by value: ArrayList.Remove drops the first entry equal to the fetched
            // Arg.
            this.ArgCollection.Remove(obj);
            return obj;
        }

        public void Remove(object obj)
        {
            ((System.Collections.ArrayList)this.ArgCollection).Remove(obj);
        }
        #endregion

        #region Property exposure of fields

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Fct
        {
            get
            {
                return this.__Fct;
            }
            set
            {
                this.__Fct = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Boolean Negate
        {
            get
            {
                return this.__Negate;
            }
            set
            {
                this.__Negate = value;
                // Assigning through the property marks Negate as present, so it is then always
                // written; assigning __Negate directly does not.
                this.__NegateSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Double Conf
        {
            get
            {
                return this.__Conf;
            }
            set
            {
                this.__Conf = value;
                this.__ConfSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public ArgCollection ArgCollection
        {
            get
            {
                // Lazy creation means the getter never returns null, but reading it also makes
                // __ArgCollection non-null for later serialization.
                if (this.__ArgCollection==null) this.__ArgCollection = new ArgCollection();
                return this.__ArgCollection;
            }
            set
            {
                this.__ArgCollection = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Value
        {
            get
            {
                return this.__Value;
            }
            set
            {
                this.__Value = value;
            }
        }
        #endregion

        public Arg()
        {
            this.Fct = "";
            // Going through the property sets __NegateSpecified, so a new Arg writes
            // Negate="false" even if it is never changed; Conf stays unspecified.
            this.Negate = false;
        }

        /// <summary>
        /// Has no body; it exists so CustomRule.MakeSchemaCompliant can call it on its Arg.
        /// </summary>
        public void MakeSchemaCompliant()
        {
        }
    }
    
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlRootAttribute(ElementName="CustomRule", Namespace="http://schema.zendelor.de/xclassify/config/CustomRule.xsd", IsNullable=false)]
    public partial class CustomRule
    {
        #region Serialized fields

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlAttributeAttribute(AttributeName="Excluding", DataType="boolean")]
        public System.Boolean __Excluding;

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.Boolean __ExcludingSpecified;

        /// <summary>
        /// One qualified "Arg" child element; any deeper nesting is held in that Arg's own
        /// collection.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlElementAttribute(Type=typeof(global::Zendelor.XClassify.CLIX.Config.CustomRules.Arg), ElementName="Arg", IsNullable=false, Form=System.Xml.Schema.XmlSchemaForm.Qualified, Namespace="http://schema.zendelor.de/xclassify/config/CustomRule.xsd")]
        public Arg __Arg;

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.Xml.Serialization.XmlTextAttribute(DataType="string")]
        public string __Value;


        #endregion

        #region Property exposure of fields

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Boolean Excluding
        {
            get
            {
                return this.__Excluding;
            }
            set
            {
                this.__Excluding = value;
                this.__ExcludingSpecified = true;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public Arg Arg
        {
            get
            {
                // Like ArgCollection, the getter creates an empty Arg on first read, so reading
                // Arg also causes an Arg element to be serialized.
                if (this.__Arg==null) this.__Arg = new Arg();
                return this.__Arg;
            }
            set
            {
                this.__Arg = value;
            }
        }

        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public string Value
        {
            get
            {
                return this.__Value;
            }
            set
            {
                this.__Value = value;
            }
        }
        #endregion

        public CustomRule()
        {
            // Set through the property so __ExcludingSpecified is true and every new rule writes
            // Excluding explicitly.
            this.Excluding = false;
        }

        public void MakeSchemaCompliant()
        {
            // Goes through the lazy Arg getter, so afterwards __Arg is never null and the rule
            // always serializes an Arg child.
            this.Arg.MakeSchemaCompliant();
        }
    }
}
