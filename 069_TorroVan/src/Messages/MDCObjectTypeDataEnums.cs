/*
 * Holds the fixed one-letter codes for the string-valued settings of MDCObjectTypeData, such as
 * ComputePdfRendition, CanHaveRetention and the edit and compute modes for decorations, labels and
 * ACLs. Each group of codes is followed by an ALL_ array that lists that group's codes in
 * declaration order. The same letter can stand for different things in different groups, so a code
 * only has meaning next to the field it belongs to.
 */
namespace TorroVan.Messages
{
	public partial class MDCObjectTypeData
	{
		/// <summary>
		/// Possible (and only) values for 'computePdfRendition'
		/// </summary>
		public static readonly string COMPUTEPDFRENDITION_DO_NOT_TRY = "N";
		public static readonly string COMPUTEPDFRENDITION_TRY_AND_ADD = "A";
		public static readonly string COMPUTEPDFRENDITION_TRY_AND_REPLACE = "R";
		/// <summary>
		/// Static fields are initialized in textual order within this file, so the three constants
		/// above already hold their values here; moving the array above them would fill it with
		/// nulls.
		/// </summary>
		public static readonly string[] ALL_COMPUTEPDFRENDITION = {
			COMPUTEPDFRENDITION_DO_NOT_TRY, COMPUTEPDFRENDITION_TRY_AND_ADD, COMPUTEPDFRENDITION_TRY_AND_REPLACE
		};
	
		/// <summary>
		/// Possible (and only) values for 'canHaveRetention'
		/// </summary>
		public static readonly string CANHAVERETENTION_FORBIDDEN = "F";
		/// <summary>
		/// Here "F" means forbidden, while in the label and ACL compute modes "F" means index
		/// fields.
		/// </summary>
		public static readonly string CANHAVERETENTION_OPTIONAL = "O";
		public static readonly string CANHAVERETENTION_MANDATORY = "M";
		public static readonly string[] ALL_CANHAVERETENTION = {
			CANHAVERETENTION_FORBIDDEN, CANHAVERETENTION_OPTIONAL, CANHAVERETENTION_MANDATORY
		};
	
		/// <summary>
		/// Possible (and only) values for 'decorationEditMode'
		/// </summary>
		public static readonly string DECORATIONEDITMODE_MANUAL = "M";
		/// <summary>
		/// The decoration, label and ACL edit-mode groups use the same letters M, C and A in the
		/// same roles.
		/// </summary>
		public static readonly string DECORATIONEDITMODE_COMPUTED_CREATION_ONLY = "C";
		public static readonly string DECORATIONEDITMODE_COMPUTED_ALWAYS = "A";
		public static readonly string[] ALL_DECORATIONEDITMODE = {
			DECORATIONEDITMODE_MANUAL, DECORATIONEDITMODE_COMPUTED_CREATION_ONLY, DECORATIONEDITMODE_COMPUTED_ALWAYS
		};
	
		/// <summary>
		/// Possible (and only) values for 'decorationComputeMode'
		/// </summary>
		public static readonly string DECORATIONCOMPUTEMODE_SCRIPT = "S";
		/// <summary>
		/// This group has two codes and no index-field option, unlike the label compute mode.
		/// </summary>
		public static readonly string DECORATIONCOMPUTEMODE_BINARY_CONTENT = "B";
		public static readonly string[] ALL_DECORATIONCOMPUTEMODE = {
			DECORATIONCOMPUTEMODE_SCRIPT, DECORATIONCOMPUTEMODE_BINARY_CONTENT
		};
	
		/// <summary>
		/// Possible (and only) values for 'labelEditMode'
		/// </summary>
		public static readonly string LABELEDITMODE_MANUAL = "M";
		public static readonly string LABELEDITMODE_COMPUTED_CREATION_ONLY = "C";
		public static readonly string LABELEDITMODE_COMPUTED_ALWAYS = "A";
		public static readonly string[] ALL_LABELEDITMODE = {
			LABELEDITMODE_MANUAL, LABELEDITMODE_COMPUTED_CREATION_ONLY, LABELEDITMODE_COMPUTED_ALWAYS
		};
	
		/// <summary>
		/// Possible (and only) values for 'labelComputeMode'
		/// </summary>
		public static readonly string LABELCOMPUTEMODE_SCRIPT = "S";
		/// <summary>
		/// "S" and "B" match the decoration compute codes, and "F" adds index-field computing.
		/// </summary>
		public static readonly string LABELCOMPUTEMODE_INDEX_FIELDS = "F";
		public static readonly string LABELCOMPUTEMODE_BINARY_CONTENT = "B";
		public static readonly string[] ALL_LABELCOMPUTEMODE = {
			LABELCOMPUTEMODE_SCRIPT, LABELCOMPUTEMODE_INDEX_FIELDS, LABELCOMPUTEMODE_BINARY_CONTENT
		};
	
		/// <summary>
		/// Possible (and only) values for 'aclEditMode'
		/// </summary>
		public static readonly string ACLEDITMODE_MANUAL = "M";
		public static readonly string ACLEDITMODE_COMPUTED_CREATION_ONLY = "C";
		public static readonly string ACLEDITMODE_COMPUTED_ALWAYS = "A";
		public static readonly string[] ALL_ACLEDITMODE = {
			ACLEDITMODE_MANUAL, ACLEDITMODE_COMPUTED_CREATION_ONLY, ACLEDITMODE_COMPUTED_ALWAYS
		};
	
		/// <summary>
		/// Possible (and only) values for 'aclComputeMode'
		/// </summary>
		public static readonly string ACLCOMPUTEMODE_SCRIPT = "S";
		/// <summary>
		/// This group has four codes and is the only one that includes "I" and "D".
		/// </summary>
		public static readonly string ACLCOMPUTEMODE_INHERIT = "I";
		public static readonly string ACLCOMPUTEMODE_DEFAULT = "D";
		public static readonly string ACLCOMPUTEMODE_INDEX_FIELDS = "F";
		public static readonly string[] ALL_ACLCOMPUTEMODE = {
			ACLCOMPUTEMODE_SCRIPT, ACLCOMPUTEMODE_INHERIT, ACLCOMPUTEMODE_DEFAULT, ACLCOMPUTEMODE_INDEX_FIELDS
		};
	
	}
}
