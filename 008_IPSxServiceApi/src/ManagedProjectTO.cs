/*
 * Turns a ManagedProject, with user names resolved through a ProjectManager, or a Project into a
 * data-contract object that WPF views bind to for tiles, tooltips and badges. Icon and
 * sample-image paths are resolved lazily against the install and data directories with default
 * fallbacks, then cached in private fields. The localized name and description are looked up in
 * user settings by interface language. Update merges a fresh copy field by field and raises
 * notifications for each field and its dependent computed properties, so a bound instance can be
 * refreshed in place.
 */
namespace IPSxServiceApi
{
    using System;
    using System.ComponentModel;
    using System.IO;
    using System.Linq;
    using System.Runtime.Serialization;
    using System.Text.RegularExpressions;
    using System.Windows;
    using IPSx.Api;
    using IPSxCore;
    using System.Windows.Media.Imaging;

    [DataContract]
    public class ManagedProjectTO : INotifyPropertyChanged
    {
        #region Fields
        private object _iconSource; // a BitmapImage; typed object so that the class loads where WPF is missing (Mono)
        private string _sampleImage;
        #endregion

        #region Properties

        #region Public

        [DataMember]
        public Guid Id { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public bool Invoice { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public string ErrorMessage { get; set; }

        [DataMember]
        public bool ShareProject { get; set; }

        /// <summary>
        /// Resolved once and then cached. The resolved IconPath is used if non-empty, otherwise
        /// icons/large/cube_green.png under the install directory. If that file does not exist, the
        /// CProjectImage application resource is used, and FindResource throws when that key is
        /// missing.
        /// </summary>
        public BitmapImage IconSource
        {
            get
            {
                if (_iconSource != null)
                {
                    return (BitmapImage)_iconSource;
                }

                string path;
                if (!string.IsNullOrEmpty(IconPath))
                {
                    path = IconPath;
                }
                else
                {
                    path = Path.Combine(
                        SystemVariables.InstallDir,
                        "icons",
                        "large",
                        $"{DefaultIcon}.png");
                }

                if (File.Exists(path))
                {
                    _iconSource = new BitmapImage(new Uri(path, UriKind.Absolute));
                }
                else
                {
                    _iconSource = Application.Current.FindResource("CProjectImage") as BitmapImage;
                }

                return (BitmapImage)_iconSource;
            }
        }

        public ManagedProjectServer Server { get; set; }

        /// <summary>
        /// File existence is checked on every read, so a sample image removed from disk is replaced
        /// by the default sample image, which is then stored.
        /// </summary>
        public string SampleImage
        {
            get
            {
                if (_sampleImage == null || !File.Exists(_sampleImage))
                {
                    _sampleImage = SystemVariables.GetDefaultSampleImage();
                }

                return _sampleImage;
            }
        }

        [DataMember]
        public string CreationUser { get; set; }

        [DataMember]
        public DateTime CreationDateTime { get; set; }

        [DataMember]
        public string ModificationUser { get; set; }

        [DataMember]
        public DateTime ModificationDateTime { get; set; }

        #endregion

        #region Protected

        /// <summary>
        /// Appends ": description" when one is given. Then, only for results over 150 characters,
        /// it inserts a line break after each run of 100 characters followed by whitespace.
        /// Example: a 180-character text whose 101st character is a space gets one break after that
        /// space; the remaining 79 characters are too few for a second match.
        /// </summary>
        private static string Format(string name, string description = null)
        {
            if (!string.IsNullOrEmpty(description))
            {
                name = $"{name}: {description}";
            }

            if (name.Length > 150)
            {
                name = Regex.Replace(name, @"(.{100}\s)", "$1\n");
            }

            return name;
        }

        /// <summary>
        /// The long form is the name followed by the localized description; the short form shows
        /// the localized description alone, or the name when there is none.
        /// </summary>
        public string LongToolTip => Format(Name, LocalizedDescription);

        public string ShortToolTip => Format(
            !string.IsNullOrEmpty(LocalizedDescription) ? LocalizedDescription : Name,
            null);

        /// <summary>
        /// DateTime.MinValue marks an unset time. The modification time wins when set, otherwise
        /// the creation time, which is itself MinValue when neither was set.
        /// </summary>
        public DateTime Date
        {
            get
            {
                if (ModificationDateTime != DateTime.MinValue)
                {
                    return ModificationDateTime;
                }

                return CreationDateTime != DateTime.MinValue ? CreationDateTime : DateTime.MinValue;
            }
        }

        public int BatchReadyCount { get; private set; }

        public int BatchErrorCount { get; private set; }

        public bool AutoCapture { get; private set; }

        public int JalnevoApplicationID { get; set; }

        #endregion
        #endregion

        #region IPropertyChanged Interface members

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName) => this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));

        #endregion

        #region --- Managed Project

        private bool _isShowingDetails;
        public bool IsShowingDetails
        {
            get => _isShowingDetails;
            set
            {
                if (_isShowingDetails == value)
                {
                    return;
                }

                _isShowingDetails = value;
                OnPropertyChanged(nameof(IsShowingDetails));
            }
        }

        [DataMember]
        public string IconPath
        {
            // The stored value is an icon name, which the getter resolves by trying the
            // custom-icon lookup, then the large-icon lookup. It does this first for the stored
            // name, and for cube_green when nothing was stored or nothing was found. If both
            // lookups return nothing, the result is null or empty, and IconSource then applies its
            // own default.
            get
            {
                string icon;
                if (!string.IsNullOrEmpty(_icon))
                {
                    icon = SystemVariables.FindProjectCustomIcon(_icon);
                    if (string.IsNullOrEmpty(icon))
                    {
                        icon = SystemVariables.FindProjectLargeIcon(_icon);
                    }
                }
                else
                {
                    icon = SystemVariables.FindProjectCustomIcon(DefaultIcon);
                    if (string.IsNullOrEmpty(icon))
                    {
                        icon = SystemVariables.FindProjectLargeIcon(DefaultIcon);
                    }
                }

                if (string.IsNullOrEmpty(icon))
                {
                    icon = SystemVariables.FindProjectCustomIcon(DefaultIcon);
                    if (string.IsNullOrEmpty(icon))
                    {
                        icon = SystemVariables.FindProjectLargeIcon(DefaultIcon);
                    }
                }

                return icon;
            }
            // The setter stores its input unresolved, so reading the property back returns the
            // lookup result rather than the value assigned.
            set
            {
                _icon = value;
                OnPropertyChanged(nameof(IconPath));
            }
        }

        private const string DefaultIcon = "cube_green";

        private string _icon;

        public ManagedProjectTO()
        {
            BatchErrorCount = 0;
            BatchReadyCount = 0;
            AutoCapture = false;
        }

        /// <summary>
        /// The icon is reduced to a file name without extension, the form the IconPath getter
        /// resolves. The sample image is located under the data directory's
        /// Projects/&lt;Name&gt;/Samples folder.
        /// </summary>
        public ManagedProjectTO(ManagedProject project, ProjectManager config)
        {
            BatchErrorCount = 0;
            BatchReadyCount = 0;
            AutoCapture = false;

            Id = project.Id;
            Name = project.Name;
            Invoice = project.Invoice;
            Description = project.Description;
            ErrorMessage = project.ErrorMessage;
            ShareProject = project.ShareProject;
            JalnevoApplicationID = project.JalnevoApplicationID;
            IconPath = !string.IsNullOrEmpty(project.IconPath) ? Path.GetFileNameWithoutExtension(project.IconPath) : DefaultIcon;

            if (!string.IsNullOrEmpty(project.SampleImage))
            {
                _sampleImage = Path.Combine(SystemVariables.GetDataDir(), "Projects", Name, "Samples", project.SampleImage);
            }

            GetBatchCount(project);

            if (project.Capture != null)
            {
                AutoCapture = project.Capture.IsServiceAuthorized;
            }

            // With history, modification user and time come from LastVersion, and creation from
            // FirstVersion. With a single version, both pairs come from that one version. The
            // local firstVersion first holds LastVersion, and lastVersion holds a resolved user,
            // not a version.
            if (project.Versions != null && project.Versions.Any())
            {
                var firstVersion = project.LastVersion;
                var lastVersion = config.FindUser(firstVersion.Author, User.AnonymousUser);
                ModificationUser = lastVersion.Name;
                ModificationDateTime = firstVersion.Date;
                if (project.Versions.Count > 1)
                {
                    firstVersion = project.FirstVersion;
                    lastVersion = config.FindUser(firstVersion.Author, User.AnonymousUser);
                }

                CreationUser = lastVersion.Name;
                CreationDateTime = firstVersion.Date;
            }
            else
            {
                // Without versions, the project's own stored user ids and timestamps are used,
                // each user resolved through config.
                var firstVersion = config.FindUser(project.CreationUserId, User.AnonymousUser);
                CreationUser = firstVersion.Name;
                CreationDateTime = project.CreationDateTime;
                var lastVersion = config.FindUser(project.ModificationUserId, User.AnonymousUser);
                ModificationUser = lastVersion.Name;
                ModificationDateTime = project.ModificationDateTime;
            }
        }

        /// <summary>
        /// Copies only changed fields from a fresh copy and raises notifications for each field and
        /// the computed properties built on it, so bindings refresh. Id, Invoice, ShareProject,
        /// JalnevoApplicationID and the user names are not copied.
        /// </summary>
        public void Update(ManagedProjectTO otherProject)
        {
            if (!string.Equals(Name, otherProject.Name))
            {
                Name = otherProject.Name;
                OnPropertyChanged(nameof(Name));
                OnPropertyChanged("DisplayName");
                OnPropertyChanged(nameof(ShortToolTip));
                OnPropertyChanged(nameof(LocalizedName));
            }

            // Both sides are compared after resolution through the IconPath getter, and the
            // resolved value is what gets stored.
            if (!string.Equals(IconPath, otherProject.IconPath))
            {
                IconPath = otherProject.IconPath;
                OnPropertyChanged(nameof(IconPath));
            }

            if (!string.Equals(Description, otherProject.Description))
            {
                Description = otherProject.Description;
                OnPropertyChanged(nameof(Description));
                OnPropertyChanged(nameof(ShortToolTip));
                OnPropertyChanged(nameof(LocalizedDescription));
            }

            if (!string.Equals(ErrorMessage, otherProject.ErrorMessage))
            {
                ErrorMessage = otherProject.ErrorMessage;
                OnPropertyChanged(nameof(ErrorMessage));
                OnPropertyChanged(nameof(ErrorVisibility));
            }

            // The other side is read through its SampleImage getter, which may have substituted
            // the default image; no notification is raised for this field.
            if (!string.Equals(_sampleImage, otherProject.SampleImage))
            {
                _sampleImage = otherProject.SampleImage;
            }

            if (BatchReadyCount != otherProject.BatchReadyCount)
            {
                BatchReadyCount = otherProject.BatchReadyCount;
                OnPropertyChanged(nameof(BatchReadyCount));
                OnPropertyChanged(nameof(BatchCountVisibility));
            }

            // Only the visibility is announced for AutoCapture, not the flag itself.
            if (AutoCapture != otherProject.AutoCapture)
            {
                AutoCapture = otherProject.AutoCapture;
                OnPropertyChanged(nameof(AutoCaptureVisibility));
            }

            // Within this class only Update can give BatchErrorCount a nonzero value, since the
            // constructors and GetBatchCount set it to zero.
            if (BatchErrorCount != otherProject.BatchErrorCount)
            {
                BatchErrorCount = otherProject.BatchErrorCount;
                OnPropertyChanged(nameof(BatchErrorCount));
                OnPropertyChanged("BatchErrorVisibility");
            }

            if (CreationDateTime != otherProject.CreationDateTime)
            {
                CreationDateTime = otherProject.CreationDateTime;
                OnPropertyChanged("selectedProject");
                OnPropertyChanged(nameof(CreationDateTime));
            }

            if (ModificationDateTime != otherProject.ModificationDateTime)
            {
                ModificationDateTime = otherProject.ModificationDateTime;
                OnPropertyChanged("selectedProject");
                OnPropertyChanged(nameof(ModificationDateTime));
                OnPropertyChanged(nameof(Date));
            }
        }

        public string LocalizedName
        {
            get
            {
                // The key combines the name with the upper-cased two-letter interface language.
                // For example, Name "Invoices" under a French UI gives "Title[Invoices].FR".
                // Without that key, the plain Name is returned.
                var value = IPSxGlobal.Instance.InterfaceCulture.TwoLetterISOLanguageName.ToUpper();
                var key = $"Title[{Name}].{value}";
                return UserSettings.Current.Strings.ContainsKey(key) ? UserSettings.Current.Strings[key] : Name;
            }
        }

        public string LocalizedDescription
        {
            get
            {
                // Same lookup with a Description[...] key, still built from Name rather than
                // Description, and falling back to Description.
                var value = IPSxGlobal.Instance.InterfaceCulture.TwoLetterISOLanguageName.ToUpper();
                var key = $"Description[{Name}].{value}";
                return UserSettings.Current.Strings.ContainsKey(key) ? UserSettings.Current.Strings[key] : Description;
            }
        }

        /// <summary>
        /// Built from a plain Project, so there is no id (Guid.Empty), no error and no sharing.
        /// User names are copied straight from the project instead of being looked up.
        /// </summary>
        public ManagedProjectTO(Project project)
        {
            BatchErrorCount = 0;
            BatchReadyCount = 0;
            AutoCapture = false;

            Id = Guid.Empty;
            Name = project.Properties.Name;
            Invoice = project.Invoice;
            Description = project.Properties.Description;
            ErrorMessage = string.Empty;
            var imageDefinition = project.CurrentImage;
            if (imageDefinition != null)
            {
                _sampleImage = imageDefinition.PathOnDisk;
            }

            IconPath = Path.GetFileNameWithoutExtension(project.IconString);
            CreationUser = project.CreationUser;
            CreationDateTime = project.CreationDateTime;
            ModificationUser = project.ModificationUser;
            ModificationDateTime = project.ModificationDateTime;
            ShareProject = false;
            JalnevoApplicationID = project.JalnevoApplicationID;
        }

        /// <summary>
        /// Counts batches whose current status is Ready, Processed or Captured; any other status
        /// reaches continue and is skipped. Example: statuses Ready, Captured and one other give
        /// BatchReadyCount 2. A null project or batch list returns before the reset, leaving the
        /// counts unchanged. Batches are copied to an array before the loop.
        /// </summary>
        private void GetBatchCount(ManagedProject project)
        {
            if (project?.Batches == null)
            {
                return;
            }
            BatchReadyCount = 0;
            BatchErrorCount = 0;
            foreach (var batch in project.Batches.ToArray())
            {
                switch (batch.CurrentActivityStatus)
                {
                    case ActivityStatus.Ready:
                        break;
                    case ActivityStatus.Processed:
                        break;
                    case ActivityStatus.Captured:
                        break;
                    default:
                        continue;
                }
                BatchReadyCount += 1;
            }
        }

        #endregion

        #region --- Binding properties

        private bool _isRenaming;
        public bool IsRenaming
        {
            get => _isRenaming;
            set
            {
                // Unlike IsShowingDetails, this raises PropertyChanged on every set, even when the
                // value is unchanged.
                _isRenaming = value;
                OnPropertyChanged(nameof(IsRenaming));
            }
        }

        /// <summary>
        /// Hidden rather than Collapsed keeps the element's layout space while it is invisible.
        /// </summary>
        public Visibility ErrorVisibility => !string.IsNullOrEmpty(ErrorMessage) ? Visibility.Visible : Visibility.Hidden;

        /// <summary>
        /// The batch badge shows only when there is no error message and at least one batch is
        /// ready, so any error hides it.
        /// </summary>
        public Visibility BatchCountVisibility
            => (string.IsNullOrEmpty(ErrorMessage) && BatchReadyCount > 0) ? Visibility.Visible : Visibility.Hidden;

        public Visibility AutoCaptureVisibility => !AutoCapture ? Visibility.Hidden : Visibility.Visible;

        /// <summary>
        /// Visible only for a shared project when running as the IPSxForJalnevo assembly.
        /// </summary>
        public Visibility JalnevoProjectVisibility => !ShareProject || SystemVariables.AssemblyName != "IPSxForJalnevo"
            ? Visibility.Hidden
            : Visibility.Visible;

        #endregion

        /// <summary>
        /// Controls that show the object without a template display the raw Name.
        /// </summary>
        public override string ToString() => this.Name;

    }
}
