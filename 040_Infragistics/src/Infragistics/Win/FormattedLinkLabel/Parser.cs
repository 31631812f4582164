/*
 * Turns a markup string into a tree of formatting nodes and supplies the string helpers the node
 * classes use to read and write that markup. Parse creates an instance, feeds the text to an
 * XmlTextReader in fragment mode and walks the reader's nodes while keeping one current parent:
 * start tags add a node and descend, end tags climb back, and text and entity references become
 * leaf children. The remaining static members cover whitespace normalization, entity escaping,
 * attribute and style output, invariant-culture number and enum parsing, and splitting and
 * trimming of text.
 */
using System;
using System.Globalization;
using System.Collections.Generic;
using Infragistics.Win.FormattedLinkLabel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using System.Text;
namespace Infragistics.Win.FormattedLinkLabel
{
    //////////////////////
    #region "NodeUnknownクラス：記述不詳の値"
    //////////////////////
    internal class NodeUnknown : NodeBase
    {
    }
    #endregion

    //////////////////////
    #region "AttributeNameValueクラス：属性名と属性値"
    //////////////////////
    struct AttributeNameValue
    {
        /// <summary>
        /// Keeps the value exactly as given, while value holds the trimmed copy used for
        /// comparisons.
        /// </summary>
        private string valueNonTrimmed;
        private string name;
        private string value;
        private string nameLower;
        private string valueLower;

        /// <summary>
        /// A null value stays null rather than becoming empty; the lower-case caches start unset
        /// and are filled by their getters on first use.
        /// </summary>
        public AttributeNameValue(string name, string value)
        {
            this.valueNonTrimmed = value;
            this.name = name;
            this.value = null == value ? null : value.Trim();
            this.nameLower = this.valueLower = null;
        }


        public string Name { get { return this.name; } }
        public string Value { get { return this.value; } }
        /// <summary>
        /// False for a null value and also for one made only of whitespace, because the value was
        /// trimmed: " " becomes "" and gives false.
        /// </summary>
        public bool HasValue
        {
            get
            {
                return null == this.value ? false : this.value.Length > 0;
            }
        }

        // Case-insensitive versions of name/value...
        public string NameLower
        {
            // Lower-cases the name with the invariant culture on first access and stores it in
            // nameLower; a null name stays null and is recomputed on each call.
            get
            {
                if (null == this.nameLower)
                {
                    this.nameLower = null == this.name ? null : Parser.ToLower(this.name);
                }
                return this.nameLower;
            }
        }
        public string ValueNonTrimmed { get { return this.valueNonTrimmed; } }
        /// <summary>
        /// Built from the trimmed value, not the untrimmed one, so " Red " yields "red".
        /// </summary>
        public string ValueLower
        {
            get
            {
                if (null == this.valueLower)
                {
                    this.valueLower = null == this.value ? null : Parser.ToLower(this.value);
                }
                return this.valueLower;
            }
        }
    }
    #endregion

    //////////////////////
    #region "Parserクラス：制御を引数に渡してツリー構造を解析"
    //////////////////////
    internal class Parser
    {

        #region "定数（文字列領域）: private領域"
        /// <summary>
        /// Unit suffixes and separators shared by the node classes when they read or write sizes
        /// and attributes.
        /// </summary>
        internal const string VALUE_POSTFIX_POINT = "pt";
        internal const string VALUE_POSTFIX_PIXEL = "px";
        internal const string VALUE_POSTFIX_PERCENT = "%";
        internal const string SPACE = " ";
        internal const char DOUBLE_QUOTE = '"';

        /// <summary>
        /// Tree built by Parse; set even when the document is null or empty, so callers always
        /// receive a root.
        /// </summary>
        private NodeRoot root;
        private string document;
        /// <summary>
        /// Reader positioned over the document; CreateNode reads the element name and attributes
        /// from its current position, so it is only valid during Parse.
        /// </summary>
        private System.Xml.XmlTextReader rr;
   
        #region "エンティティ文字列配列"
    
        /////////////////////////
        // 特殊文字　 黒=「&nbsp」白=「&edsp」
        /////////////////////////
        internal const string NBSP = "nbsp";
        internal const string EDSP = "edsp";

        // EntityString-Array
        private static int NBSP_INDEX = 2;
        /// <summary>
        /// Index of the "edsp" name in Entities; together with NBSP_INDEX it marks the pairs that
        /// EscapeText and UnescapeText leave alone when skipNBSP is true.
        /// </summary>
        private static int EBSP_INDEX = 4;

        /// <summary>
        /// Flat array of name/value pairs: even indexes hold entity names, the following odd index
        /// holds the replacement text. "amp" is first, so EscapeText turns "&amp;" into "&amp;amp;"
        /// before any other entity adds its own "&amp;".
        /// </summary>
        internal static readonly string[] Entities =
            new string[] {
            "amp",  "&",
            "nbsp"," ",
            "edsp"," ",
            "lt",   "<",
            "gt",   ">",
            "quot", "\"",

            };

  
        #endregion

        #endregion


        #region "初期化処理と解析エンジン完了処理"
        #region "コンストラククタ　Construct"
        /// <summary>
        /// Private so that parsing only runs through the static Parse, which pairs construction
        /// with one Parse call.
        /// </summary>
        private Parser(string document)
        {
            this.document = document;
        }
        #endregion
        #region "セッター＆ゲッター"

        #region "CultureInfo"
        //
        // 要約:
        //     文化固有の書式情報を提供するオブジェクトを取得します。
        //
        // 戻り 値:
        //     文化固有の書式情報を格納しているオブジェクト。
        internal static CultureInfo CultureInfo
        {
            // Invariant culture, used by ToLower so that lower-casing names does not depend on the
            // machine's locale.
            get { return CultureInfo.InvariantCulture; }
        }
        #endregion

        #region "NEW_LINE：キャリッジリターンと改行コードをセットで返す。"
        //
        // 要約:
        //     実行環境に適した、行末を表す文字列を取得します。
        //
        // 戻り 値:
        //     実行環境に適した、行末を表す文字列。
        internal static string NEW_LINE
        {
            get { return Environment.NewLine; }
        }
        #endregion

        #endregion
        #endregion


        #region "解析エンジン：文書をノードツリーに変換"
        /// <summary>
        /// Each call uses a fresh Parser, so no reader or tree state is shared between documents; a
        /// null or empty document gives an empty NodeRoot.
        /// </summary>
        internal static NodeRoot Parse(string document)
        {

            //パーサー解析器（解析配分）
            Parser parser = new Parser(document);

            //解析の実行
            parser.Parse();
            return parser.root;
        }
        #endregion



        //////////////////////
        #region "連続する空白文字を1つの半角スペースに置換"
        static string NormalizeString(string str)
        {
            // Stays null until the first character that must change, so a string needing no change
            // is returned as the same instance without copying.
            StringBuilder retVal = null;
            bool prevSpace = false;                    //スペース確認の変数

            for (int i = 0; i < str.Length; i++) //本文char位置
            {
                char c = str[i];                     //location現在文字

                // Uses char.IsWhiteSpace, so tabs, carriage returns and line feeds count as well
                // as spaces.
                bool curSpace = IsWhiteSpace(c);    //現在の文字が空白文字か

                // A single plain space needs no change; only a whitespace char after another
                // whitespace char, or a non-space whitespace char, forces the copy.
                if (curSpace)
                {
                    //前の文字が空白、または半角スペース以外の空白文字の場合
                    if (prevSpace || ' ' != c)
                    {
                        // The builder starts with the unchanged prefix str[0..i), so the
                        // characters already scanned are kept.
                        if (null == retVal)
                            retVal = new StringBuilder(str, 0, i, str.Length - 1); //Newで宣言
                        // Example "a \t b": the space at 1 is kept, the tab at 2 creates the
                        // builder holding "a " and is dropped, the space at 3 is dropped, and the
                        // result is "a b".
                        if (prevSpace)
                        {
                            continue; //連続する空白は読み飛ばす
                        }
                        else
                            c = ' ';  // <! 半角スペース　！>
                    }
                }
                prevSpace = curSpace;
                if (null != retVal)
                {
                    //c:変換済みのChar
                    retVal.Append(c);
                }
            }

            if (null != retVal)
            {
                string endResult = retVal.ToString();

                return endResult;
            }
            return str;
        }
        #endregion

        #region "テキストノードの追加"
        /// <summary>
        /// CDATA and entity text are passed with normalize false so their whitespace is kept as
        /// written.
        /// </summary>
        static void AddTextNode(NodeBase parentNode, string text, bool normalize)
        {
            if (normalize)
                text = NormalizeString(text);

            parentNode.AddChildNode(new NodeText(text));
        }
        #endregion

        #region "エンティティ変換"
        /// <summary>
        /// Looks up entity names only at even indexes and returns the paired text; an unknown name
        /// gives null, which Parse treats as nothing to add.
        /// </summary>
        internal static string FromEntityRef(string val)
        {
            for (int i = 0; i < Entities.Length; i += 2)
            {
                if (val == Entities[i])
                    return Entities[1 + i];
            }
            return null;
        }

        /// <summary>
        /// Reverse lookup over the values at odd indexes; returns the first name whose text
        /// matches, or null.
        /// </summary>
        internal static string ToEntityRef(string val)
        {
            for (int i = 1; i < Entities.Length; i += 2)
            {
                if (val == Entities[i])
                    return Entities[i - 1];
            }
            return null;
        }

        internal static string EscapeText(string text)
        {
            return EscapeText(text, true);
        }

        /// <summary>
        /// Replaces each entity's text with "&amp;name;" in Entities order; with skipNBSP true the
        /// "nbsp" and "edsp" pairs are left out so their text is not rewritten.
        /// </summary>
        internal static string EscapeText(string text, bool skipNBSP)
        {
            for (int i = 1; i < Entities.Length; i += 2)
            {
                // i - 1 is the index of the name paired with the text at i, which is what
                // NBSP_INDEX and EBSP_INDEX hold.
                if (!skipNBSP || (i - 1 != NBSP_INDEX && i - 1 != EBSP_INDEX))
                    text = text.Replace(Entities[i], "&" + Entities[i - 1] + ";");
            }
            return text;
        }

        /// <summary>
        /// Inverse of EscapeText with the same pair order and the same skipNBSP rule, turning
        /// "&amp;lt;" back into "&lt;".
        /// </summary>
        internal static string UnescapeText(string text, bool skipNBSP)
        {
            for (int i = 1; i < Entities.Length; i += 2)
            {
                if (!skipNBSP || (i - 1 != NBSP_INDEX && i - 1 != EBSP_INDEX))
                    text = text.Replace("&" + Entities[i - 1] + ";", Entities[i]);
            }
            return text;
        }
        #endregion

        #region "文書の解析処理"
        private void Parse()
        {
            this.root = new NodeRoot();
            // A null or empty document leaves the fresh empty root in place and never creates the
            // reader.
            if (null == this.document || 0 == this.document.Length)
                return;

            // Fragment mode with Element context lets the text hold several top-level elements and
            // bare text instead of one document element.
            this.rr = new XmlTextReader(this.document, XmlNodeType.Element, null);
            this.rr.Normalization = true;
            // All whitespace is reported so that spaces between tags survive as text nodes, which
            // AddTextNode then normalizes.
            this.rr.WhitespaceHandling = WhitespaceHandling.All;

            // The parent that new children attach to; elements move it down and end tags move it
            // up.
            NodeBase currentNode = this.root;
            while (this.rr.Read())
            {
                XmlNodeType nodeType = this.rr.NodeType;
                switch (nodeType)
                {
                    case XmlNodeType.Element:
                        {
                            NodeBase node = CreateNode();
                            currentNode.AddChildNode(node);
                            // An empty element such as "<br/>" has no end tag, so descending into
                            // it would leave later content nested inside it.
                            if (!this.rr.IsEmptyElement)
                                currentNode = node;
                        }
                        break;

                    case XmlNodeType.Text:
                    case XmlNodeType.CDATA:
                    case XmlNodeType.Whitespace:
                    case XmlNodeType.SignificantWhitespace:
                        // Text, CDATA and whitespace all become NodeText children; only CDATA
                        // skips whitespace normalization.
                        AddTextNode(currentNode, this.rr.Value, XmlNodeType.CDATA != nodeType);
                        break;

                    case XmlNodeType.EntityReference:
                        {
                            string entityName = this.rr.Name;
                            string entityValue = FromEntityRef(entityName);
                            // Entity names not listed in Entities, or mapped to empty text, are
                            // dropped without adding a node.
                            if (null == entityValue || entityValue.Length <= 0)
                                break;

                            // Consecutive &nbsp; references are merged into one node by raising
                            // its SpaceCount instead of adding siblings.
                            if (NBSP == entityName)
                            {
                                NodeNBSP lastNbsp = currentNode.LastChildNode as NodeNBSP;
                                if (null != lastNbsp)
                                {
                                    lastNbsp.SpaceCount++;
                                }
                                else
                                {
                                    NodeNBSP nbsp = new NodeNBSP();
                                    nbsp.SpaceCount = 1;
                                    currentNode.AddChildNode(nbsp);
                                }
                                break;
                            }

                            // Runs of "&edsp;" are merged like "&nbsp;": the SpaceCount of a
                            // directly preceding NodeEditSpace is raised, e.g. three in a row give
                            // one node with count 3.
                            if (EDSP == entityName)
                            {
                                NodeEditSpace lastEdsp = currentNode.LastChildNode as NodeEditSpace;
                                if (null != lastEdsp)
                                {
                                    lastEdsp.SpaceCount++;
                                }
                                else
                                {
                                    NodeEditSpace edsp = new NodeEditSpace();
                                    edsp.SpaceCount = 1;
                                    currentNode.AddChildNode(edsp);
                                }
                                break;
                            }

                            // The other listed entities become plain text nodes holding their
                            // replacement text, unnormalized.
                            AddTextNode(currentNode, entityValue, false);
                        }
                        break;

                    case XmlNodeType.EndElement:
                        // Moves back to the parent; if the parent is null the current node falls
                        // back to the root, so a stray end tag cannot leave a null parent.
                        currentNode = currentNode.Parent;
                        if (null == currentNode)
                            currentNode = this.root;
                        break;
                }
            }
        }
        #endregion

        #region "要素名からノードを生成"
        private NodeBase CreateNode()
        {
            // Matching is on the lower-cased name, so "<B>" and "<b>" both create NodeBold.
            string name = this.rr.Name.ToLower();
            NodeBase node;
            switch (name)
            {
                case "a":
                    node = new NodeAnchor();
                    break;
                case "b":
                    node = new NodeBold();
                    break;
                case "br":
                    node = new NodeBreakLine();
                    break;
                case "em":
                    node = new NodeEmphasize();
                    break;
                case "font":
                    node = new NodeFont();
                    break;
                case "hr":
                    node = new NodeHR();
                    break;
                case "img":
                    node = new NodeImage();
                    break;
                case "i":
                    node = new NodeItalics();
                    break;
                case "p":
                    node = new NodeParagraph();
                    break;
                case "span":
                    node = new NodeSpan();
                    break;
                case "strong":
                    node = new NodeStrong();
                    break;
                case "u":
                    node = new NodeUnderline();
                    break;
                case "s":
                    node = new NodeStrikeout();
                    break;
                default:
                    // Unrecognized element names still get a node, so their children attach under
                    // it and the next end tag climbs back to the right level.
                    node = new NodeUnknown();
                    break;
            }

            if (this.rr.HasAttributes)
            {
                // Each node type reads its own attributes from the reader while it sits on the
                // element.
                node.ReadAttributes(this.rr);
                // Reading attributes can leave the reader on an attribute; moving back to the
                // element is needed before Parse checks IsEmptyElement and calls Read.
                this.rr.MoveToElement();
            }
            return node;
        }
        #endregion

        #region "空白文字(タブ、スペース、キャリッジリターン、改行) 判定: String"
        /// <summary>
        /// True for an empty string as well, since the ranged overload checks no characters.
        /// </summary>
        internal static bool IsWhiteSpace(string text)
        {
            return IsWhiteSpace(text, 0, text.Length);
        }
        #endregion
        #region "空白文字(タブ、スペース、キャリッジリターン、改行) 判定: String"
        /// <summary>
        /// Checks text[index] through text[index + length - 1]; returns true only if every one is
        /// whitespace, and true when length is 0.
        /// </summary>
        internal static bool IsWhiteSpace(string text, int index, int length)
        {
            for (int i = index; i < index + length; ++i)
            {
                if (!IsWhiteSpace(text, i))
                    return false;
            }
            return true;
        }
        #endregion

        #region "末尾の文字が空白文字かの確認処理"
        /// <summary>
        /// Null or empty text gives false instead of throwing.
        /// </summary>
        internal static bool EndsWithSpace(string text)
        {
            return (null != text && text.Length > 0) && IsWhiteSpace(text, text.Length - 1);
        }
        #endregion
        #region "先頭の文字が空白文字かの確認処理"
        internal static bool BeginsWithSpace(string text)
        {
            return (null != text && text.Length > 0) && IsWhiteSpace(text, 0);
        }
        #endregion
        #region "文字位置[0～text.Length-1]の位置に空白文字があるか確認"
        /// <summary>
        /// Throws for an index outside the string; callers pass positions they have already
        /// bounded.
        /// </summary>
        internal static bool IsWhiteSpace(string text, int index)
        {
            return IsWhiteSpace(text[index]);
        }
        #endregion

   

        #region "空白文字判定: char"
        internal static bool IsWhiteSpace(char c)
        {
            return (char.IsWhiteSpace(c));
        }
        #endregion
        #region "アトリビュート確認"

        #region "属性変更 :属性「属性値」"
        /// <summary>
        /// Returns the value unchanged; AppendAttribute routes every value through here before
        /// writing it.
        /// </summary>
        internal static string EscapeAttributeValue(string attributeValue)
        {
            return attributeValue;
        }
        #endregion

        #region "属性変更: Name"
        internal static string EscapeAttributeName(string attributeName)
        {
            return attributeName;
        }
        #endregion
        #endregion

        #region "文字列の追加処理：Append文字列処理: StringBuilder « string attributeName, string attributeValue"
        /// <summary>
        /// Defaults: an empty value skips the attribute and a leading space is written.
        /// </summary>
        internal static void AppendAttribute(StringBuilder sb, string attributeName, string attributeValue)
        {
            AppendAttribute(false, sb, attributeName, attributeValue);
        }
        #endregion
        #region "属性追加処理: allowEmptyValue指定"
        internal static void AppendAttribute(bool allowEmptyValue, StringBuilder sb, string attributeName, string attributeValue)
        {
            AppendAttribute(allowEmptyValue, sb, attributeName, attributeValue, true);
        }
        #endregion
        #region "属性追加処理: prependSpace指定"
        internal static void AppendAttribute(StringBuilder sb, string attributeName, string attributeValue, bool prependSpace)
        {
            AppendAttribute(false, sb, attributeName, attributeValue, prependSpace);
        }
        #endregion

        #region "属性追加処理"
        /// <summary>
        /// Writes ' name="value"', e.g. (sb, "href", "x") appends ' href="x"' with prependSpace
        /// true.
        /// </summary>
        internal static void AppendAttribute(bool allowEmptyValue, StringBuilder sb, string attributeName, string attributeValue, bool prependSpace)
        {
            // Skips the whole attribute when the name is null or empty, and when the value is null
            // or empty unless allowEmptyValue is set; then an empty value writes name="".
            if ((null == attributeValue || 0 == attributeValue.Length) && !allowEmptyValue ||
                (null == attributeName || 0 == attributeName.Length))
            {
                return;
            }

            if (prependSpace)
                sb.Append(Parser.SPACE);

            sb.Append(EscapeAttributeName(attributeName));
            sb.Append('=');
            sb.Append(DOUBLE_QUOTE);
            sb.Append(EscapeAttributeValue(attributeValue));
            sb.Append(DOUBLE_QUOTE);
        }
        #endregion
        #region "スタイルをカスタマイズする"
        /// <summary>
        /// Appends "name:value;" only when both parts are non-empty, e.g. adding font-size 10pt
        /// after "color:red;" gives "color:red; font-size:10pt;".
        /// </summary>
        internal static void AppendStyleAttribute(StringBuilder sb, string name, string value)
        {
            if (null != name && name.Length > 0 && null != value && value.Length > 0)
            {
                int len = sb.Length;
                // A space follows a previous ';' so declarations are separated; the first
                // declaration gets no leading space.
                if (len > 0 && ';' == sb[len - 1])
                    sb.Append(' ');
                sb.Append(name).Append(':').Append(value);
                sb.Append(';');
            }

        }
        #endregion

        internal static void AppendStyleAttribute(StringBuilder sb, string name, Color color)
        {
            // The color text comes from NodeFont.ConvertToString; if it is empty the string
            // overload writes nothing.
            string val = NodeFont.ConvertToString(color);
            AppendStyleAttribute(sb, name, val);
        }
        #region "大文字小文字を区別して文字列を比較するStringEquals"
        static internal bool StringEquals(string aa, string bb)
        {
            return StringEquals(aa, bb, false);
        }
        #endregion
        #region "文字列を比較CultureInfo２種"
        /// <summary>
        /// Compares with string.Compare under the current culture; caseInsensitive true makes
        /// "Bold" equal "bold".
        /// </summary>
        static internal bool StringEquals(string aa, string bb, bool caseInsensitive)
        {
            return 0 == string.Compare(aa, bb, caseInsensitive, CultureInfo.CurrentCulture);
        }
        #endregion
        #region "部分Substring　文字列を渡して文字列抽出 簡易動作"
        /// <summary>
        /// A start index of 0 returns the same string instance instead of a copy.
        /// </summary>
        internal static string Substring(string str, int startIndex)
        {
            if (0 == startIndex)
                return str;

            return str.Substring(startIndex);
        }
        #endregion
        #region "部分Substring　文字列を渡してlengthの生成 フォーム"
        /// <summary>
        /// Returns the same instance when the range covers the whole string; any other range goes
        /// to string.Substring and throws if out of bounds.
        /// </summary>
        internal static string Substring(string str, int startIndex, int length)
        {
            if (0 == startIndex && length == str.Length)
                return str;

            return str.Substring(startIndex, length);
        }
        #endregion

        // A simple Substring alternative that does not return NULL or throw exceptions...
        internal static string SafeSubstring(string str, int startIndex, int length)
        {
            // Out-of-range requests are clamped instead of throwing: a negative start becomes 0, a
            // start past the end or a non-positive length gives an empty string.
            if (startIndex < 0)
                startIndex = 0;
            if (startIndex >= str.Length)
                return string.Empty;
            if (length <= 0)
                return string.Empty;
            // Cuts the length to what remains, e.g. "hello" from 3 with length 10 becomes length 2
            // and returns "lo".
            if (startIndex + length - 1 >= str.Length)
                length = str.Length - startIndex; //remainより受取
            if (length <= 0)
                return string.Empty;

            return Substring(str, startIndex, length);
        }

        #region "引用符 文字ストリング処理を引数に、double&Single引用の確認文字列処理"
        /// <summary>
        /// Removes one pair of matching quotes only: "'a'" becomes "a", while a string opening with
        /// one kind of quote and closing with the other, or shorter than 2 chars, is returned
        /// unchanged.
        /// </summary>
        internal static string TrimQuotes(string str)
        {
            if (str.Length >= 2)
            {
                char x = str[0];
                char y = str[str.Length - 1];
                if (('\'' == x && '\'' == y) ||
                     (DOUBLE_QUOTE == x && DOUBLE_QUOTE == y))
                {
                    str = str.Substring(1, str.Length - 2);
                }
            }
            return str;
        }
        #endregion



        #region "数値解析"

        #region "文字列を整数に変換"
        internal static int ParseInt(string str)
        {

            // NumberStyles.Number with invariant info allows surrounding whitespace, a sign and
            // ',' group separators, so "1,234" gives 1234 on any locale; invalid text throws.
            return int.Parse(str, NumberStyles.Number, NumberFormatInfo.InvariantInfo);
        }

        #endregion

        #region "文字列を整数に変換・失敗時は既定値を返す"
        /// <summary>
        /// Returns defVal for null, empty or unparsable text; any exception from ParseInt is
        /// swallowed.
        /// </summary>
        internal static int ParseInt(string str, int defVal)
        {
            try
            {
                if (null != str && str.Length > 0)
                    return ParseInt(str);
            }
            catch { }//失敗

            return defVal;
        }

        #region "文字列を浮動小数点数に変換"
        internal static float ParseFloat(string str)
        {           //FormatProvider (IFomatProvider) NumberFormatInfo
            // Invariant info means '.' is always the decimal point, so "1.5" parses as 1.5
            // regardless of locale; invalid text throws.
            return float.Parse(str, NumberStyles.Number, NumberFormatInfo.InvariantInfo);
        }
        #endregion

        #endregion

        #endregion



        #region "Enum型への変換"


        /// <summary>
        /// Parses a string into a value of the given enum type.
        /// </summary>
        /// <param name="enumType">enum Type</param>
        /// <param name="val">string to parse</param>
        /// <param name="defVal">value returned when parsing fails</param>
        /// <returns></returns>
        internal static object ParseEnumHelper(Type enumType, string val, object defVal)
        {
            try
            {
                // Enum.Parse here ignores case and also accepts comma-separated names and numeric
                // strings; null, empty and failing input all return defVal.
                if (val != null && val.Length > 0)
                    return Enum.Parse(enumType, val, true);
            }
            catch
            {
            }

            return defVal;
        }
        #endregion

        /// <summary>
        /// Splits text on splitBy but keeps each separator as its own item, e.g. "a--b" on "-"
        /// gives "a", "-", "-", "b"; empty pieces between adjacent separators are not added.
        /// </summary>
        internal static string[] SplitString(string text, string splitBy)
        {
            List<string> list = null;

            int prevPos = 0;

            // Each search starts just past the previous separator, so overlapping matches are not
            // found.
            for (int pos = text.IndexOf(splitBy, prevPos); pos >= 0;
                 pos = text.IndexOf(splitBy, prevPos))
            {
                if (null == list)
                    list = new List<string>();

                if (prevPos < pos)
                {
                    list.Add(text.Substring(prevPos, pos - prevPos));
                }
                list.Add(splitBy);
                prevPos = pos + splitBy.Length;
            }

            // Text after the last separator is added only when a separator was found at all.
            if (null != list)
            {
                int pos = text.Length;
                if (prevPos < pos)
                {
                    list.Add(text.Substring(prevPos, pos - prevPos));
                }
            }

            // Returns null, not an empty array, when the separator never occurs.
            return (null != list && list.Count > 0) ? list.ToArray() : null;
        }

        /// <summary>
        /// Returns the non-whitespace words only; whitespace runs are dropped, e.g. "  ab cd "
        /// gives "ab" and "cd". Null, empty or all-whitespace input gives null.
        /// </summary>
        internal static string[] SplitString(string str)
        {
            if (null == str || str.Length <= 0)
                return null;

            List<string> strList = new List<string>(4);

            int prev = 0;
            // Seeds the state from the first character so leading whitespace is not taken as the
            // end of a word.
            bool prevIsWhiteSpace = IsWhiteSpace(str, 0);

            for (int i = 0; i < str.Length; i++)// 1文字ずつ・解析開始
            {
                // The first whitespace char after a word closes that word, taking the chars from
                // prev up to i.
                if (IsWhiteSpace(str, i)) //空白文字の場合
                {
                    if (!prevIsWhiteSpace)
                    {
                        //分割 SubString
                        strList.Add(str.Substring(prev, i - prev));
                        prev = i; //Move
                        prevIsWhiteSpace = true;
                    }
                }
                else //空白文字でない場合は解析更新を継続する。
                {
                    // The first non-whitespace char after a run starts a new word at i, discarding
                    // the run.
                    if (prevIsWhiteSpace)
                    {
                        prev = i;
                        prevIsWhiteSpace = false;
                    }
                }
            }
            // A word reaching the end of the string has no whitespace to close it, so it is added
            // here.
            if (!prevIsWhiteSpace)
            {
                strList.Add(str.Substring(prev, str.Length - prev));
            }

            //要素が無ければnull返却
            return strList.Count <= 0 ? null : strList.ToArray();
        }
        /// <summary>
        /// Returns text without leading and trailing whitespace and reports the removed parts
        /// through the out strings, which stay null when nothing was cut, e.g. "  ab " returns
        /// "ab", left "  ", right " ".
        /// </summary>
        static internal string TrimStringHelper(string text, out string leftTrimmedOffPortion,
                                                out string rightTrimmedOffPortion)
        {
            leftTrimmedOffPortion = rightTrimmedOffPortion = null;

            // Find the first non-whitespace char
            int iStart = 0;
            int iEnd = text.Length - 1;
            for (; iStart < text.Length; ++iStart)
            {
                if (!IsWhiteSpace(text, iStart))
                    break;
            }

            // All-whitespace text, including an empty string, returns null and puts the whole text
            // in the left portion.
            if (iStart == text.Length)
            {
                leftTrimmedOffPortion = text;
                return null;
            }

            // Find the last non-whitespace char
            for (; iEnd > iStart; --iEnd)
            {
                if (!IsWhiteSpace(text, iEnd))
                    break;
            }

            // Figure out left and right trimmed off portions
            bool apply_trim = false;
            // Only a non-zero start means leading whitespace was found.
            if (iStart > 0)
            {
                leftTrimmedOffPortion = text.Substring(0, iStart);
                apply_trim = true;
            }

            // iEnd is the last non-whitespace index, so anything after it is trailing whitespace.
            if (1 + iEnd < text.Length)
            {
                rightTrimmedOffPortion = text.Substring(1 + iEnd);
                apply_trim = true;
            }

            // When nothing was trimmed the same instance is returned.
            if (!apply_trim)
                return text;

            return text.Substring(iStart, 1 + iEnd - iStart);
        }

        /// <summary>
        /// True if any char is whitespace under char.IsWhiteSpace, not only a space.
        /// </summary>
        internal static bool ContainsSpaces(string text)
        {
            for (int i = 0; i < text.Length; ++i)
            {
                if (IsWhiteSpace(text, i))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// True only when two whitespace chars are adjacent, e.g. "a  b" but not "a b c".
        /// </summary>
        internal static bool ContainsMultipleConsecutiveSpaces(string text)
        {
            bool prevSpace = false;
            for (int i = 0; i < text.Length; ++i)
            {
                if (IsWhiteSpace(text, i))
                {
                    if (prevSpace)
                        return true;
                    prevSpace = true;
                }
                else
                    prevSpace = false;
            }
            return false;
        }

        /// <summary>
        /// Array form of the list overload; null when the text has no run of two or more whitespace
        /// chars to split at.
        /// </summary>
        internal static string[] SplitAtMultipleConsecutiveSpaces(string text)
        {
            List<string> list;
            SplitAtMultipleConsecutiveSpaces(text, out list);
            return (null == list) ? null : list.ToArray();
        }

        /// <summary>
        /// Cuts text at runs of two or more whitespace chars and keeps each run as its own item;
        /// single spaces stay inside tokens, e.g. "a b  c" gives "a b", "  ", "c".
        /// </summary>
        internal static void SplitAtMultipleConsecutiveSpaces(string text, out List<string> list)
        {
            // firstTokenPos is where the pending token starts; multipleConsecutiveSpacesPos is
            // where the current whitespace run began, or -1 outside a run.
            int firstTokenPos = 0; int multipleConsecutiveSpacesPos = -1;
            list = null;
            for (int i = 0; i < text.Length; ++i)
            {
                if (IsWhiteSpace(text, i))
                {
                    if (multipleConsecutiveSpacesPos < 0)
                        multipleConsecutiveSpacesPos = i;
                }
                else if (multipleConsecutiveSpacesPos >= 0)
                {
                    // A run is only judged when a non-whitespace char ends it; a run at the very
                    // end is never split off and stays in the last item.
                    if (i - multipleConsecutiveSpacesPos > 1)
                    {
                        if (null == list)
                            list = new List<string>();
                        // A run at the very start has no token before it, so only the run is
                        // added, e.g. "  a" gives "  ", "a".
                        if (firstTokenPos < multipleConsecutiveSpacesPos)
                            list.Add(text.Substring(firstTokenPos, multipleConsecutiveSpacesPos - firstTokenPos));
                        list.Add(text.Substring(multipleConsecutiveSpacesPos, i - multipleConsecutiveSpacesPos));
                        firstTokenPos = i;
                    }
                    multipleConsecutiveSpacesPos = -1;
                }
            }
            // The remainder after the last split is added only when at least one split happened;
            // otherwise list stays null.
            if (null != list)
                list.Add(text.Substring(firstTokenPos));
        }

        internal static string ToString(System.Enum val)
        {

            return val.ToString();
        }

        #region "画像のエンコード・デコード"
        /// <summary>
        /// Image conversion goes through StyleUtilities, using the same string form as the app
        /// styling code.
        /// </summary>
        internal static string EncodeImage(Image img)
        {
            return Infragistics.Win.AppStyling.StyleUtilities.ValueToXmlString(img);
        }

        /// <summary>
        /// Returns null if the parsed result is not an Image.
        /// </summary>
        internal static Image DecodeImage(string data)
        {
            return Infragistics.Win.AppStyling.StyleUtilities.ParseImage(data) as Image;
        }
        #endregion

        /// <summary>
        /// Uses Color equality, which also compares name and known-color state, so Color.Red and
        /// Color.FromArgb(255, 0, 0) are not the same.
        /// </summary>
        internal static bool AreColorsSame(Color c1, Color c2)
        {
            return c1 == c2;
        }

        internal static bool IsNullOrEmpty(string str)
        {
            return null == str || 0 == str.Length;
        }

        /// <summary>
        /// Null-tolerant concatenation: a null side is ignored and two nulls give an empty string.
        /// </summary>
        internal static string Join(string s1, string s2)
        {
            if (null != s1 && null != s2)
                return s1 + s2;

            if (null != s1)
                return s1;

            return null != s2 ? s2 : string.Empty;
        }

        /// <summary>
        /// Both a null object and a ToString returning null give an empty string.
        /// </summary>
        internal static string ToString(object o)
        {
            string str = null == o ? null : o.ToString();
            return null == str ? string.Empty : str;
        }

        #region "小文字変換"
        /// <summary>
        /// Lower-cases with the invariant culture, so "TITLE" becomes "title" on every locale.
        /// </summary>
        internal static string ToLower(string str)
        {
            return str.ToLower(CultureInfo);
        }

        /// <summary>
        /// Returns a new array; the input array is left unchanged.
        /// </summary>
        internal static string[] ToLower(string[] arr)
        {
            string[] result = new string[arr.Length];
            for (int i = 0; i < arr.Length; i++)
            {
                result[i] = ToLower(arr[i]);
            }
            return result;
        }
        #endregion
		}
		#endregion
}
