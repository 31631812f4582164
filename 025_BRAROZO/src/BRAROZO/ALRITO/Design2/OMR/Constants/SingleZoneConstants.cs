namespace BRAROZO.ALRITO.Design2.OMR.Constants
{
    public class SingleZoneConstants
    {
        /// <summary>
        /// The separator that is used in SingleZones inside a textbox for e.g. IPCheckboxes to separate the checkbox values in the textbox.
        /// </summary>
        public const char SEPARATOR = ';';

        /// <summary>
        /// The min height of the bounding box inside the canvas.
        /// </summary>
        public const int MIN_HEIGHT = 30;

        /// <summary>
        /// The min length of the name that has been entered inside the bounding box.
        /// The empty string as the name should not be valid.
        /// </summary>
        public const int MIN_NAME_LENGTH = 1;

        /// <summary>
        /// The min width of the bounding box inside the canvas.
        /// </summary>
        public const int MIN_WIDTH = 30;

        /// <summary>
        /// The default name of a new single zone.
        /// </summary>
        public const string DEFAULT_NAME_SINGLE_ZONE = "newCheckBox";
    }
}
