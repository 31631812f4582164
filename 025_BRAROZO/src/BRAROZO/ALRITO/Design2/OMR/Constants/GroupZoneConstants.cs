namespace BRAROZO.ALRITO.Design2.OMR.Constants
{
    public class GroupZoneConstants
    {
        /// <summary>
        /// Used to draw a box inside the bounding box and for making sure that the visual content has some space from the bounding box outlines.
        /// </summary>
        public const int INNER_OFFSET_TO_BOUNDARY = 5;

        /// <summary>
        /// The min height of the bounding box inside the canvas.
        /// </summary>
        public const int MIN_HEIGHT = 50;

        /// <summary>
        /// The min length of the name that has been entered inside the bounding box.
        /// The empty string as the name should not be valid.
        /// </summary>
        public const int MIN_NAME_LENGTH = 1;

        /// <summary>
        /// The min width of the bounding box inside the canvas.
        /// </summary>
        public const int MIN_WIDTH = 50;

        /// <summary>
        /// The default name of a new group zone.
        /// </summary>
        public const string DEFAULT_NAME_GROUP_ZONE = "newGroupZone";

        /// <summary>
        /// This marker text is rejected as a name by String_Name_IsNotEmptyListName, so no real
        /// zone can look like the empty list entry.
        /// </summary>
        public const string EMPTY_LIST_NAME = "-----";
    }
}
