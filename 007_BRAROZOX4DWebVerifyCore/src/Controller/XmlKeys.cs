/*
 * Defines string constants whose values must be exactly their own field names. Creating an
 * instance checks this by reflection and throws if any constant has drifted from its name. Nothing
 * else in the class has state or behaviour.
 */
using System.Reflection;
using System;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
    /// <summary>
    /// This class is used as a frame for constant definitions of xml keys.
    /// </summary>
    /// <remarks>
    /// It would be recommended to define all these constants as readonly (initializing them at runtime) to prohibit inlining,
    /// which may be a criterion to recompile the clients, too, when the client must not be kept in sync as strict as with inlined constants.
    /// </remarks>
    public class XmlKeys
    {
        /// <summary>
        /// Each value must match its field name character for character, because the constructor
        /// compares them with ordinal, case-sensitive string inequality.
        /// </summary>
        public const string State = "State";
        public const string ErrorState = "ErrorState";
        public const string Connection = "Connection";
        public const string Handle = "Handle";
        public const string ExternalHandle = "ExternalHandle";
        public const string Joblist = "Joblist";
        public const string Columns = "Columns";
        public const string Column = "Column";
        public const string Job = "Job";
        public const string JobId = "JobId";
        public const string BatchId = "BatchId";
        public const string AutoLoadJob = "AutoLoadJob";
        public const string ProfileList = "ProfileList";
        public const string SuperDoc = "SuperDoc";
        public const string Fields = "Fields";
        public const string Field = "Field";
        public const string Document = "Document";   
        public const string Documents = "Documents"; 
        public const string IsAttachment = "IsAttachment";
        public const string VerifyComment = "VerifyComment";
        public const string Type = "Type";
        public const string DataType = "DataType";
        public const string Name = "Name";
        public const string DisplayName = "DisplayName";
        public const string Alignment = "Alignment";
        public const string IsAutoselect = "IsAutoselect";
        public const string Width = "Width";
        public const string Row = "Row";
        public const string FieldIsCompletionAvailable = "FieldIsCompletionAvailable";
        public const string DateFormatString = "DateFormatString";
        public const string Separator1 = "Separator1";
        public const string Separator2 = "Separator2";
        public const string Precision = "Precision";
        public const string GridColumn = "GridColumn";
        public const string GridRow = "GridRow";
        public const string FieldsGroup = "FieldsGroup";
        public const string Action = "Action";
        public const string ExitMode = "ExitMode";
        public const string Shortcuts = "Shortcuts";

        public const string Shortcut = "Shortcut";
        public const string MainMenu = "MainMenu";
        public const string Menu = "Menu";
        public const string VerifyConfiguration = "VerifyConfiguration";
        public const string Key = "Key";
        public const string CommandId = "CommandId";
        public const string IsShift = "IsShift";
        public const string IsAlt = "IsAlt";
        public const string IsCtrl = "IsCtrl";
        public const string KeyDisplayName = "KeyDisplayName";
        public const string Id = "Id";
        public const string Value = "Value";
        public const string Command = "Command";
        public const string IsHeader = "IsHeader";
        public const string IsFromScript = "IsFromScript";
        public const string IsExternalUrl = "IsExternalUrl";
        public const string IsEnabled = "IsEnabled";
        public const string IsVisible = "IsVisible";
        public const string StyleIdentifier = "StyleIdentifier";
        
        
        /// <summary>
        /// Only constructing an instance runs the check, so a mismatch goes unnoticed until
        /// something calls new XmlKeys().
        /// </summary>
        public XmlKeys()
        {
            // Const fields are public static literals, so this lookup returns every constant
            // declared above, along with any other public static field added later.
            foreach (FieldInfo fieldInfo in typeof(XmlKeys).GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                // GetValue(null) reads a static value without an instance. The cast to String
                // means every public static field here must hold a string, or the cast throws
                // first. For example, if Width held "width", the comparison "Width" != "width" is
                // true and construction fails.
                if (fieldInfo.Name != (String)fieldInfo.GetValue(null))
                {
                    // The message names the offending field and the value it should hold, so the
                    // failure points straight at the constant to correct.
                    throw new InvalidProgramException("xml key has wrong content: XmlKeys." + fieldInfo.Name + ". Please set its value to '" + fieldInfo.Name + "'!" );
                }
            }
        }
    }
}
