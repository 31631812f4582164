/*
 * Measures a tree node's on-screen size and caches it in the node until the owning control's
 * metrics version changes. The measurement adds up borders, check glyph, image, left and right
 * images, indent and the label text, and the label is measured separately by CalculateLabelSize.
 * The rest of the class resolves per-node settings through a fixed chain: the node's own Override,
 * then the parent collection's override, then the control's level override, then the control. It
 * also walks to neighbouring visible nodes through the control's visible-nodes array, builds path
 * strings from ancestor texts, copies state from another node, and keeps the visible-nodes manager
 * and active node in step when visibility changes.
 */
namespace Infragistics.Win.UltraWinTree
{
    using Infragistics.Shared;
    using Infragistics.Win;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    public partial class UltraTreeNode
    {
        /// <summary>
        /// Returns the cached size unless the node is attached and its metricsVersion differs from
        /// the control's; otherwise it recomputes, stores the result in size and stamps
        /// metricsVersion so the next call is a cache hit. Column layouts take their size from the
        /// column set; plain layouts add up the parts left to right.
        /// </summary>
        private void CalcItemSizeInternal(out int height, out int width)
        {
            int num3;
            int num2;
            // Both outputs start at zero so the border sums below build on a known value.
            width = num2 = 0;
            height = num3 = num2;
            // A detached node cannot be measured, so it returns whatever size it last held; a
            // matching version means nothing affecting metrics has changed since the last pass.
            if ((this.owningControl == null) || (this.owningControl.MetricsVersion == this.metricsVersion))
            {
                height = this.size.Height;
                width = this.size.Width;
                return;
            }
            UIElementBorderStyle borderStyleNodeResolved = this.BorderStyleNodeResolved;
            // Border widths for all four sides; top and bottom feed the height, left and right
            // bracket the content width.
            UIElementBorderWidths widths2 = DrawUtility.CalculateBorderWidths(borderStyleNodeResolved, Border3DSide.Left | Border3DSide.Top | Border3DSide.Right | Border3DSide.Bottom);
            height += widths2.Top + widths2.Bottom;
            // With columns shown, width is the column set's preferred node width plus left and
            // right borders plus this node's indentation, and height adds the preferred height to
            // the border sum.
            if (this.ShowColumnsResolved)
            {
                UltraTreeColumnSet displayColumnSetResolved = this.DisplayColumnSetResolved;
                Size preferredNodeSize = displayColumnSetResolved.LayoutManager.PreferredNodeSize;
                width = preferredNodeSize.Width;
                width += widths2.Left + widths2.Right;
                height += preferredNodeSize.Height;
                width += this.Indentation;
                this.size = new Size(width, height);
                this.metricsVersion = this.owningControl.MetricsVersion;
            }
            else
            {
                // The glyph is a radio button for option-button style and a check box otherwise;
                // its size comes from the control's UI element when available, else the default
                // glyph size, and is then scaled for touch mode.
                GlyphType type = this.IsStyleOptionButton ? GlyphType.RadioButton : GlyphType.CheckBox;
                Size size2 = (this.Control != null) ? UIElementDrawParams.GetGlyphSize(type, null, null, this.Control.UIElement) : GlyphInfoBase.DefaultGlyphSize;
                size2 = this.owningControl.AdjustForTouchMode(size2);
                if (!this.UseEditorResolved && (this.IsEditing && ((this.owningControl != null) && this.owningControl.LabelEditNode.Active)))
                {
                    height = this.owningControl.LabelEditNode.Height;
                    width = this.owningControl.LabelEditNode.Width;
                    if ((this.IsStyleCheckBox || (this.IsTriStateCheckBox || this.IsStyleOptionButton)) && (this.Text.Length < 2))
                    {
                        width += size2.Width + 3;
                    }
                }
                // The cached Graphics taken here is released only after text measuring, so nothing
                // between the two calls may return early.
                Graphics cachedGraphics = TreeUtils.GetCachedGraphics(this.owningControl);
                AppearanceData data = new AppearanceData();
                // Only font data is requested, since the font is the only appearance value the
                // measurement needs.
                AppearancePropFlags requestedProps = AppearancePropFlags.FontData;
                bool isEditing = this.IsEditing;
                EmbeddableEditorBase editorResolved = this.EditorResolved;
                // While editing with an embeddable editor, the label-edit appearance supplies the
                // font; otherwise the normal appearance is resolved with the current hot-tracking,
                // active and expanded states and with selected forced to true.
                if (isEditing && (editorResolved != null))
                {
                    this.ResolveLabelEditAppearance(ref data, ref requestedProps);
                }
                else
                {
                    this.ResolveAppearance(ref data, ref requestedProps, this.IsHotTracking, this.IsActive, true, this.Expanded);
                }
                Font controlFont = this.owningControl.Font;
                Font font2 = null;
                // A font is created only when the appearance carries font data; that font belongs
                // to this method and is disposed after measuring.
                if (data.HasFontData)
                {
                    font2 = data.CreateFont(controlFont);
                    if (font2 != null)
                    {
                        controlFont = font2;
                    }
                }
                // CalculateLabelSize reads multilineCached, so it has to be set before the label
                // is measured.
                this.multilineCached = this.MultilineResolved;
                // Width restarts at zero and is built in order: glyph, image, glyph padding, left
                // images, indent and left border; the running total then becomes textOffset.
                width = 0;
                this.imageHeight = 0;
                this.imageWidth = 0;
                // Example: a 13x13 glyph adds 16 to width and sets height to 16, leaving 3 pixels
                // of spacing in each direction.
                if (this.IsStyleCheckBox || (this.ReserveCheckBoxSpaceResolved || this.IsStyleOptionButton))
                {
                    width += size2.Width + 3;
                    height = size2.Height + 3;
                }
                // An image taken from the control's ImageList uses that list's uniform image size;
                // any other image uses the resolved image size.
                if ((this.owningControl.ImageList != null) && this.isImageFromImageList)
                {
                    this.imageHeight = this.owningControl.ImageList.ImageSize.Height;
                    this.imageWidth = this.owningControl.ImageList.ImageSize.Width;
                }
                else
                {
                    Size imageSizeResolved = this.ImageSizeResolved;
                    this.imageHeight = imageSizeResolved.Height;
                    this.imageWidth = imageSizeResolved.Width;
                }
                // Example: a 16-pixel image adds 19 to width, the image plus a 3-pixel gap; a
                // zero-width image adds nothing.
                if (this.imageWidth > 0)
                {
                    width += this.imageWidth + 3;
                }
                if (this.NodeStyleResolved != NodeStyle.Standard)
                {
                    width += this.GlyphPaddingResolved;
                }
                height = Math.Max(height, this.imageHeight);
                if (this.HasLeftImages)
                {
                    // Each left image adds its width plus the control's image padding, e.g. three
                    // 16-pixel images with padding 2 add 54.
                    width += (this.owningControl.LeftImagesSize.Width + this.owningControl.ImagePadding) * this.LeftImages.Count;
                }
                // Root-level nodes get no indent unless the control indents the root level.
                if (!this.IsRootLevelNode || this.owningControl.ShouldIndentRootLevel)
                {
                    width += this.owningControl.IndentResolved;
                }
                width += widths2.Left;
                // textOffset is the horizontal distance from the node's left edge to where the
                // label starts; CalculateLabelSize uses it while editing to work out how much room
                // the editor has.
                this.textOffset = width;
                // The call is constrained with zero limits, so only the node's resolved maximum
                // label size caps the measurement, and it also records constrainedTextSize.
                Size size3 = this.CalculateLabelSize(cachedGraphics, controlFont, this.TextToRender, this.multilineCached, editorResolved != null, 0, 0, true);
                this.textWidth = size3.Width;
                this.unconstrainedTextSize = Size.Empty;
                // Height becomes the larger of the glyph/image height and the text height, so a
                // tall image is not clipped by a one-line label.
                height = Math.Max(height, size3.Height);
                width += size3.Width;
                if (font2 != null)
                {
                    font2.Dispose();
                }
                TreeUtils.ReleaseCachedGraphics(this.owningControl, cachedGraphics);
                // Left and right image heights can raise the node height; right images also add
                // their widths plus padding after the text.
                if (this.HasLeftImages && (this.owningControl.LeftImagesSize.Height > height))
                {
                    height = this.owningControl.LeftImagesSize.Height;
                }
                if (this.HasRightImages)
                {
                    if (this.owningControl.RightImagesSize.Height > height)
                    {
                        height = this.owningControl.RightImagesSize.Height;
                    }
                    width += (this.owningControl.RightImagesSize.Width + this.owningControl.ImagePadding) * this.RightImages.Count;
                }
                width += widths2.Right;
                height += widths2.Top + widths2.Bottom;
                // The version is stamped before the final clamps; they only adjust the values
                // stored just below.
                this.metricsVersion = this.owningControl.MetricsVersion;
                // Minimums: height is at least the expansion indicator height and then at least
                // 16, and width at least 4, before touch mode scales the stored size.
                if (height < this.owningControl.ExpansionIndicatorSizeResolved.Height)
                {
                    height = this.owningControl.ExpansionIndicatorSizeResolved.Height;
                }
                width = Math.Max(4, width);
                height = Math.Max(0x10, height);
                this.size = new Size(width, height);
                this.size = this.owningControl.AdjustForTouchMode(this.size);
            }
        }

        /// <summary>
        /// Measures the label text, or asks the embeddable editor for its size, then applies width
        /// and height limits and, while editing, adds room for typing. A limit of zero means
        /// unlimited. When constrained is false both limits end up zero, because the arguments are
        /// replaced by the resolved values computed only inside the constrained branch.
        /// </summary>
        internal Size CalculateLabelSize(Graphics gr, Font font, string text, bool multiline, bool addExtraSpaceWhileEditing, int maxWidth, int maxHeight, bool constrained)
        {
            int maxLabelHeightResolved = 0;
            int maxLabelWidthResolved = 0;
            if (constrained)
            {
                maxLabelHeightResolved = this.MaxLabelHeightResolved;
                maxLabelWidthResolved = this.MaxLabelWidthResolved;
                // Combining limits: resolved 200 with argument 150 gives 150; resolved 0 with
                // argument 150 gives 150; resolved 200 with argument 0 gives 200.
                maxLabelWidthResolved = (maxLabelWidthResolved == 0) ? maxWidth : ((maxWidth > 0) ? Math.Min(maxLabelWidthResolved, maxWidth) : maxLabelWidthResolved);
                maxLabelHeightResolved = (maxLabelHeightResolved == 0) ? maxHeight : ((maxHeight > 0) ? Math.Min(maxLabelHeightResolved, maxHeight) : maxLabelHeightResolved);
            }
            maxWidth = maxLabelWidthResolved;
            maxHeight = maxLabelHeightResolved;
            string extraText = null;
            // While editing, the width limit is the room between the label start and the right
            // edge of the viewable area. Example: OverallLeft 40, horizontal scroll 10, viewable
            // left 0 and textOffset 50 give left 80; with viewable right 300 the limit becomes 220
            // unless a smaller positive limit was already set.
            if (this.IsEditing)
            {
                if (this.owningControl != null)
                {
                    Rectangle viewableArea = this.owningControl.ViewableArea;
                    int left = this.OverallLeft - this.owningControl.GetScrollPosition(ScrollBarType.horizontal);
                    left += viewableArea.Left + this.textOffset;
                    // Clamping left to the viewable edge keeps a node scrolled partly out of view
                    // from claiming more than the visible width.
                    left = Math.Max(left, viewableArea.Left);
                    if ((maxWidth < 1) || (maxWidth > (viewableArea.Right - left)))
                    {
                        maxWidth = viewableArea.Right - left;
                    }
                }
                // The extra text widens the editor so typing has room. Multiline text gets it
                // appended to the text itself, and extraText is cleared so it is not measured a
                // second time below.
                if (addExtraSpaceWhileEditing)
                {
                    extraText = "Wj";
                    if (this.multilineCached)
                    {
                        text = ((text == null) || (text.Length == 0)) ? extraText : (text + extraText);
                        extraText = null;
                    }
                }
            }
            EmbeddableEditorBase editorResolved = this.EditorResolved;
            // An embeddable editor reports its own size for the width limit. Otherwise non-empty
            // text is measured, wrapped at maxWidth only when multiline with a positive limit;
            // null or empty text yields MINIMUM_SIZE.
            Size size2 = (editorResolved != null) ? editorResolved.GetSize(this.owningControl.EditorOwner, this, false, true, this.IsEditing, maxWidth) : (((text != null) && (text.Length != 0)) ? (((maxWidth <= 0) || !this.multilineCached) ? Size.Ceiling(DrawUtility.MeasureString(gr, text, font, DrawUtility.GetGdiDrawStringFlags(this.owningControl))) : Size.Ceiling(DrawUtility.MeasureString(gr, text, font, maxWidth, DrawUtility.GetGdiDrawStringFlags(this.owningControl)))) : MINIMUM_SIZE);
            // Touch-mode scaling applies only to sizes measured here, not to sizes an editor
            // reports.
            if ((editorResolved == null) && (this.owningControl != null))
            {
                size2 = this.owningControl.AdjustForTouchMode(size2);
            }
            // Bold text gets 2 extra pixels of width on top of the measured size.
            if ((font != null) && font.Bold)
            {
                size2 = new Size(size2.Width + 2, size2.Height);
            }
            // Constrained calls record their size in constrainedTextSize; while editing, only the
            // first value is kept once one exists.
            if (constrained && (!this.IsEditing || this.constrainedTextSize.IsEmpty))
            {
                this.constrainedTextSize = size2;
            }
            // For single-line text with no editor or a text editor, the extra text is measured
            // separately: its width is added and the height becomes the larger of the two.
            if (this.IsEditing && addExtraSpaceWhileEditing)
            {
                if ((editorResolved == null) || (editorResolved is EditorWithText))
                {
                    if (extraText != null)
                    {
                        Size size3 = Size.Ceiling(DrawUtility.MeasureString(gr, extraText, font, DrawUtility.GetGdiDrawStringFlags(this.owningControl)));
                        size2.Width += size3.Width;
                        size2.Height = Math.Max(size2.Height, size3.Height);
                    }
                }
                // For multiline text without an editor, extraText is already null here, so the
                // condition always holds and 4 pixels of height are added.
                if (this.multilineCached && (editorResolved == null))
                {
                    bool flag1;
                    if (this.textRectangle.IsEmpty)
                    {
                        flag1 = true;
                    }
                    else
                    {
                        flag1 = extraText == null;
                    }
                    if (flag1)
                    {
                        size2.Height += 4;
                    }
                }
            }
            // The width cap applies only to measured text, since an editor's size was already
            // computed against maxWidth. The 2 pixels added while editing come after the cap, so
            // the result can exceed maxWidth by 2.
            if (maxWidth > 0)
            {
                if (editorResolved == null)
                {
                    size2.Width = Math.Min(size2.Width, maxWidth);
                }
                if (this.IsEditing && addExtraSpaceWhileEditing)
                {
                    size2.Width += 2;
                }
            }
            if (maxHeight > 0)
            {
                size2.Height = Math.Min(size2.Height, maxHeight);
            }
            return size2;
        }

        /// <summary>
        /// Public wrapper around CalcItemSizeInternal, hidden from the editor and marked obsolete.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never), Obsolete("Use Bounds property instead.")]
        public void CalcItemSize(out int height, out int width)
        {
            this.CalcItemSizeInternal(out height, out width);
        }

        /// <summary>
        /// Visible defaults to true, so it is serialized only when false; ResetVisible goes back to
        /// true through the property setter.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public virtual bool ShouldSerializeVisible()
        {
            return !this.visible;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetVisible()
        {
            this.Visible = true;
        }

        /// <summary>
        /// Copies settings from source into this node. Left and right images, the override and
        /// child nodes are cloned into this node's own collections when the source has them; when
        /// it does not, the images and override are set to null, but existing children are left as
        /// they are. size, level and visible are written to fields, bypassing setters, so no
        /// visibility processing or change notification runs for them.
        /// </summary>
        protected internal virtual void InitializeFrom(UltraTreeNode source)
        {
            this.size = source.Size;
            this.CheckedState = source.CheckedState;
            this.Enabled = source.Enabled;
            this.Key = source.Key;
            this.Tag = source.Tag;
            this.DataKey = source.DataKey;
            this.Text = source.Text;
            if (source.HasLeftImages)
            {
                this.LeftImages.CloneFrom(source.LeftImages);
            }
            else
            {
                this.leftImages = null;
            }
            this.LeftImagesAlignment = source.LeftImagesAlignment;
            if (source.HasRightImages)
            {
                this.RightImages.CloneFrom(source.RightImages);
            }
            else
            {
                this.rightImages = null;
            }
            this.RightImagesAlignment = source.RightImagesAlignment;
            this.level = source.Level;
            if (source.HasOverride)
            {
                this.Override.CloneFrom(source.Override);
            }
            else
            {
                this.overrideObj = null;
            }
            this.visible = source.Visible;
            if (source.cellValues != null)
            {
                TreeColumnsCollection dataColumns = source.DataColumns;
                if (dataColumns != null)
                {
                    // Cell values are rekeyed by column key into clonedCellValues; null values are
                    // skipped and only the first value per key is kept.
                    this.clonedCellValues = new Dictionary<string, object>(dataColumns.Count);
                    foreach (UltraTreeNodeColumn column in dataColumns)
                    {
                        object obj2 = source.cellValues[column];
                        if ((obj2 != null) && !this.clonedCellValues.ContainsKey(column.Key))
                        {
                            this.clonedCellValues.Add(column.Key, obj2);
                        }
                    }
                }
            }
            if (source.HasNodes)
            {
                this.Nodes.CloneFrom(source.Nodes);
            }
        }

        internal void SetParent(UltraTreeNode node)
        {
            this.parent = node;
        }

        /// <summary>
        /// Builds the path by prepending each ancestor's text and a separator, using the control's
        /// PathSeparator or a backslash when detached. Example: ancestors "A" and "B" with
        /// separator "\" give "A\B\C" for node "C"; a root node returns only its own text.
        /// </summary>
        internal string GetFullPathName()
        {
            string str = "";
            for (UltraTreeNode parent = this.parent; parent != null; parent = parent.Parent)
            {
                str = (this.owningControl != null) ? (parent.Text + this.owningControl.PathSeparator + str) : (parent.Text + @"\" + str);
            }
            return (str + this.Text);
        }

        /// <summary>
        /// Scans the control's flat visible-nodes array from just after this node's VisibleIndex
        /// and returns the first entry, or the first enabled one unless disregardEnabledStatus is
        /// set. Returns null for a detached node or when none follows.
        /// </summary>
        internal UltraTreeNode GetNextVisibleNode(bool disregardEnabledStatus)
        {
            int visibleIndex = this.VisibleIndex;
            if (this.owningControl == null)
            {
                return null;
            }
            UltraTreeNode node = this;
            int num3 = this.owningControl.VisibleNodesArray.Count - 1;
            for (int i = visibleIndex + 1; i <= num3; i++)
            {
                node = (UltraTreeNode) this.owningControl.VisibleNodesArray[i];
                if (disregardEnabledStatus || node.EnabledResolved)
                {
                    return node;
                }
            }
            return null;
        }

        /// <summary>
        /// Same scan as GetNextVisibleNode but going backwards toward index 0; null when no match
        /// precedes this node.
        /// </summary>
        internal UltraTreeNode GetPrevVisibleNode(bool disregardEnabledStatus)
        {
            int visibleIndex = this.VisibleIndex;
            UltraTreeNode node = this;
            for (int i = visibleIndex - 1; i >= 0; i--)
            {
                node = (UltraTreeNode) this.owningControl.VisibleNodesArray[i];
                if (disregardEnabledStatus || node.EnabledResolved)
                {
                    return node;
                }
            }
            return null;
        }

        /// <summary>
        /// Resolves with the node's current hot-tracking, active, selected and expanded states;
        /// size calculation instead passes selected as true.
        /// </summary>
        public void ResolveAppearance(ref AppearanceData appData, ref AppearancePropFlags requestedProps)
        {
            bool isHotTracking = this.IsHotTracking;
            bool isActive = this.IsActive;
            bool expanded = this.Expanded;
            bool shouldDrawSelected = this.ShouldDrawSelected;
            this.ResolveAppearance(ref appData, ref requestedProps, isHotTracking, isActive, shouldDrawSelected, expanded);
        }

        /// <summary>
        /// Overall top comes from the control; a detached node reports 0.
        /// </summary>
        internal int OverallTop
        {
            get
            {
                return ((this.owningControl != null) ? this.owningControl.GetOverallTop(this) : 0);
            }
        }

        /// <summary>
        /// Precedence: the node's own override, then the parent collection's override, then the
        /// control's override for this level, then the control. A control value of -1 means unset,
        /// and the node's own size height is used instead.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public int ItemHeightResolved
        {
            get
            {
                if ((this.overrideObj != null) && this.overrideObj.ShouldSerializeItemHeight())
                {
                    return this.overrideObj.ItemHeight;
                }
                Override nodesOverride = this.GetNodesOverride();
                if ((nodesOverride != null) && nodesOverride.ShouldSerializeItemHeight())
                {
                    return nodesOverride.ItemHeight;
                }
                if ((this.owningControl != null) && (this.owningControl.HasNodeLevelOverride(this.level) && this.owningControl.NodeLevelOverrides[this.level].ShouldSerializeItemHeight()))
                {
                    return this.owningControl.NodeLevelOverrides[this.level].ItemHeight;
                }
                int num = -1;
                if (this.owningControl != null)
                {
                    num = this.owningControl.ItemHeightResolved;
                }
                if (num == -1)
                {
                    Size size = this.Size;
                    num = size.Height;
                }
                return num;
            }
        }

        /// <summary>
        /// Zero for root-level nodes when the root level is not indented, and zero in the Outlook
        /// Express view style; otherwise the control's resolved indent.
        /// </summary>
        internal int Indentation
        {
            get
            {
                int num = 0;
                if (this.IsRootLevelNode && ((this.owningControl == null) || !this.owningControl.ShouldIndentRootLevel))
                {
                    return num;
                }
                return ((this.owningControl != null) && this.owningControl.IsViewStyleOutlookExpress) ? num : this.owningControl.IndentResolved;
            }
        }

        /// <summary>
        /// Same precedence chain as ItemHeightResolved; an explicit setting counts as true only
        /// when it is DefaultableBoolean.True, and a detached node without overrides resolves to
        /// false.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool ReserveCheckBoxSpaceResolved
        {
            get
            {
                if ((this.overrideObj != null) && this.overrideObj.ShouldSerializeReserveCheckBoxSpace())
                {
                    return (this.overrideObj.ReserveCheckBoxSpace == DefaultableBoolean.True);
                }
                Override nodesOverride = this.GetNodesOverride();
                if ((nodesOverride != null) && nodesOverride.ShouldSerializeReserveCheckBoxSpace())
                {
                    return (nodesOverride.ReserveCheckBoxSpace == DefaultableBoolean.True);
                }
                if ((this.owningControl != null) && (this.owningControl.HasNodeLevelOverride(this.level) && this.owningControl.NodeLevelOverrides[this.level].ShouldSerializeReserveCheckBoxSpace()))
                {
                    return (this.owningControl.NodeLevelOverrides[this.level].ReserveCheckBoxSpace == DefaultableBoolean.True);
                }
                return ((this.owningControl != null) && this.owningControl.ReserveCheckBoxSpaceResolved);
            }
        }

        /// <summary>
        /// Same precedence and DefaultableBoolean.True test as ReserveCheckBoxSpaceResolved,
        /// applied to image space.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public bool ReserveImageSpaceResolved
        {
            get
            {
                if ((this.overrideObj != null) && this.overrideObj.ShouldSerializeReserveImageSpace())
                {
                    return (this.overrideObj.ReserveImageSpace == DefaultableBoolean.True);
                }
                Override nodesOverride = this.GetNodesOverride();
                if ((nodesOverride != null) && nodesOverride.ShouldSerializeReserveImageSpace())
                {
                    return (nodesOverride.ReserveImageSpace == DefaultableBoolean.True);
                }
                if ((this.owningControl != null) && (this.owningControl.HasNodeLevelOverride(this.level) && this.owningControl.NodeLevelOverrides[this.level].ShouldSerializeReserveImageSpace()))
                {
                    return (this.owningControl.NodeLevelOverrides[this.level].ReserveImageSpace == DefaultableBoolean.True);
                }
                return ((this.owningControl != null) && this.owningControl.ReserveImageSpaceResolved);
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string FullPath
        {
            get
            {
                return this.GetFullPathName();
            }
        }

        /// <summary>
        /// A handle is taken from the control's NextHandle on the first read while attached and
        /// kept from then on; a detached node reports zero until it is read while attached.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IntPtr Handle
        {
            get
            {
                if ((this.handle == IntPtr.Zero) && (this.owningControl != null))
                {
                    this.handle = new IntPtr(this.owningControl.NextHandle);
                }
                return this.handle;
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsEditing
        {
            get
            {
                return this.editing;
            }
        }

        /// <summary>
        /// The setter does nothing when the value is unchanged; otherwise internalExpand performs
        /// the expand or collapse.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool Expanded
        {
            get
            {
                return this.expanded;
            }
            set
            {
                if (value != this.expanded)
                {
                    this.internalExpand(value);
                }
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsHotTracking
        {
            get
            {
                return ((this.owningControl != null) && (this.owningControl.HotTrackingNode == this));
            }
        }

        /// <summary>
        /// The field changes first. The visible-nodes manager, active node and top node are updated
        /// only when the node is attached, the control is not updating and no node property editor
        /// is open, but the property-change notice is raised on every real change.
        /// </summary>
        public virtual bool Visible
        {
            get
            {
                return this.visible;
            }
            set
            {
                if (value != this.visible)
                {
                    this.visible = value;
                    int visibleIndex = -1;
                    if ((this.owningControl != null) && !this.owningControl.IsUpdating)
                    {
                        VisibleNodesManager visibleNodesManager = this.owningControl.VisibleNodesManager;
                        bool isDirty = visibleNodesManager.IsDirty;
                        if (!this.owningControl.IsOnNodePropertyEditor)
                        {
                            if (this.owningControl.TopNode != null)
                            {
                                // The top node's visible index is read before the list changes so
                                // VerifyTopNode can compare against the old scroll position.
                                visibleIndex = this.owningControl.TopNode.VisibleIndex;
                            }
                            // If the manager was dirty before and is no longer dirty now, the list
                            // counts as rebuilt and incremental processing is skipped; if
                            // processing the change fails, the manager is marked dirty for a full
                            // rebuild.
                            bool flag2 = (isDirty && !visibleNodesManager.IsDirty) || visibleNodesManager.ProcessVisibleStateChanged(this, value);
                            if (!flag2)
                            {
                                visibleNodesManager.IsDirty = true;
                            }
                            // An active node that changes visibility hands activation to the next
                            // visible node, else the previous one, which may be null.
                            if (this.owningControl.ActiveNode == this)
                            {
                                UltraTreeNode toNode = this.NextVisibleNode;
                                if (toNode == null)
                                {
                                    toNode = this.PrevVisibleNode;
                                }
                                this.owningControl.SetActiveNode(toNode);
                            }
                            visibleNodesManager.VerifyTopNode(visibleIndex);
                        }
                    }
                    this.NotifyPropChange(PropertyIds.Visible, null);
                }
            }
        }

        /// <summary>
        /// True only once the control has painted, the node resolves as visible, and its bounds lie
        /// vertically within the viewable area; a partly visible node counts as not in view.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool IsInView
        {
            get
            {
                if (this.owningControl != null)
                {
                    if (this.owningControl != null)
                    {
                        if (this.owningControl.HasPainted)
                        {
                            if (!this.VisibleResolved)
                            {
                                return false;
                            }
                            if ((this.Bounds.Top < this.owningControl.ViewableArea.Top) || (this.Bounds.Bottom > this.owningControl.ViewableArea.Bottom))
                            {
                                return false;
                            }
                            return true;
                        }
                    }
                    return false;
                }
                return false;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public UltraTreeNode NextVisibleNode
        {
            get
            {
                return this.GetNextVisibleNode(true);
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public UltraTreeNode Parent
        {
            get
            {
                return this.parent;
            }
        }

        /// <summary>
        /// Child nodes live in their parent's Nodes and root nodes in the control's Nodes; a
        /// detached root node returns null.
        /// </summary>
        [Browsable(false)]
        public TreeNodesCollection ParentNodesCollection
        {
            get
            {
                if (this.parent != null)
                {
                    return this.parent.Nodes;
                }
                return ((this.owningControl != null) ? this.owningControl.Nodes : null);
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public UltraTreeNode PrevVisibleNode
        {
            get
            {
                return this.GetPrevVisibleNode(true);
            }
        }

        /// <summary>
        /// Created on first read, so reading Override makes HasOverride true. The setter moves the
        /// change-handler subscription from the old object to the new one, so changes inside the
        /// override reach this node.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public Override Override
        {
            get
            {
                if (this.overrideObj == null)
                {
                    this.overrideObj = new Override(this.owningControl);
                    this.overrideObj.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                }
                return this.overrideObj;
            }
            set
            {
                if (value != this.overrideObj)
                {
                    if (this.overrideObj != null)
                    {
                        this.overrideObj.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
                    }
                    this.overrideObj = value;
                    if (this.overrideObj != null)
                    {
                        this.overrideObj.SubObjectPropChanged += this.SubObjectPropChangeHandler;
                    }
                    this.NotifyPropChange(PropertyIds.Override, null);
                }
            }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool HasOverride
        {
            get
            {
                return (this.overrideObj != null);
            }
        }

        /// <summary>
        /// Serialized only when an override exists and reports non-default content.
        /// </summary>
        protected bool ShouldSerializeOverride()
        {
            return (this.HasOverride && this.overrideObj.ShouldSerialize());
        }

        /// <summary>
        /// Clears the override's settings but keeps the object, so HasOverride stays true.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public void ResetOverride()
        {
            if (this.HasOverride)
            {
                this.overrideObj.Reset();
            }
        }

        /// <summary>
        /// Descends into the last child that resolves as visible, recursively, while nodes are
        /// expanded. Example: expanded A whose last visible child B is expanded with last visible
        /// child C returns C; a collapsed node or one with no visible children returns itself.
        /// </summary>
        internal UltraTreeNode LastVisibleNode
        {
            get
            {
                UltraTreeNode node = this;
                if (((this.nodes != null) && (this.nodes.Count > 0)) && this.Expanded)
                {
                    for (int i = this.nodes.Count - 1; i >= 0; i--)
                    {
                        if (this.nodes.GetNodeWithoutVerification(i).VisibleResolved)
                        {
                            node = this.nodes.GetNodeWithoutVerification(i);
                            return node.LastVisibleNode;
                        }
                    }
                }
                return node;
            }
        }
    }
}
