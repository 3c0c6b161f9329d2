/*
 * Supplies the static drawing helpers that the Sense controls call from their paint code.
 * SenseFont groups fonts and text routines by surface (calendar, control, full-screen control,
 * message box, panel), SenseImage groups the matching shapes and gradients, and SenseMenu is a
 * popup menu that reports picks by item name. Almost every text routine funnels into the private
 * DrawText, which draws one non-wrapping, vertically centred, ellipsis-trimmed line, with colour
 * chosen from enabled and highlighted flags, disabled winning. The nested Designer classes call
 * the same routines with fixed flags, so design-time and run-time drawing match. Fonts are static
 * and shared by every caller, so disposing one breaks every later draw that uses it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.Drawing;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK.DrawingCE
{
	/// <summary>
	/// Serves only as a container: every member is a nested type.
	/// </summary>
	public sealed class SenseAPIs
	{
		public sealed class SenseAboutBox
		{
		}

		public sealed class SenseCalendarBox
		{
		}

		public sealed class SenseMessageBox
		{
		}


        /// <summary>
        /// Wraps a ContextMenuStrip that is rebuilt on each Show. A click hands the picked entry's
        /// Item string, not its display text, to OnClick subscribers. The instance owns the strip
        /// and holds it until Dispose or the next Show.
        /// </summary>
        public sealed class SenseMenu
        {
            public delegate void ClickEventHandler(String ItemName);

            /// <summary>
            /// Backing delegate for OnClick; null while nobody is subscribed, which OnItemClick
            /// checks before invoking.
            /// </summary>
            ClickEventHandler onClick;
            /// <summary>
            /// Current strip; null before the first Show and after Dispose.
            /// </summary>
            ContextMenuStrip menu;

            public event ClickEventHandler OnClick
            {
                add { onClick += value; }
                remove { onClick -= value; }
            }

            /// <summary>
            /// Can be called repeatedly: the null check and reset make a second call do nothing,
            /// which Show relies on by calling it first.
            /// </summary>
            public void Dispose()
            {
                if (menu != null)
                    menu.Dispose();
                menu = null;
            }   

            /// <summary>
            /// Shows a SenseMenu.
            /// </summary>
            /// <param name="items">The menu items to show.</param>
            public void Show(MenuItem[] items)
            {
                // Releases the strip from a previous Show, so each call starts from an empty menu
                // instead of keeping the old strip alive.
                Dispose();
                menu = new ContextMenuStrip();
                foreach (MenuItem item in items)
                {
                    // Every entry shares OnItemClick; the handler tells entries apart through
                    // their Tag.
                    ToolStripMenuItem entry = new ToolStripMenuItem(item.Text, null, new EventHandler(OnItemClick));
                    // The Item string is what OnItemClick reports, so two entries with the same
                    // Text can still be distinguished.
                    entry.Tag = item.Item;
                    entry.Checked = item.Selected;
                    entry.Enabled = item.Enabled;
                    menu.Items.Add(entry);
                }
                // Anchors the menu to the active form, falling back to the first open form; with
                // no form open the menu is built but never shown.
                Form owner = Form.ActiveForm;
                if (owner == null && Application.OpenForms.Count > 0)
                    owner = Application.OpenForms[0];
                // Point (0, ClientSize.Height) puts the menu's top-left at the bottom-left corner
                // of the owner's client area.
                if (owner != null)
                    menu.Show(owner, new Point(0, owner.ClientSize.Height));
            }

            /// <summary>
            /// Only the entries built in Show are wired here, so the sender cast holds; a null Item
            /// reaches subscribers as null.
            /// </summary>
            void OnItemClick(object sender, EventArgs e)
            {
                if (onClick != null)
                    onClick((String)((ToolStripMenuItem)sender).Tag);
            }

            /// <summary>
            /// Read-only description of one entry: Text is shown, Item is reported on click,
            /// Selected sets the check mark and Enabled decides whether it can be picked.
            /// </summary>
            public struct MenuItem
            {
                internal readonly String Text, Item;
                internal readonly Boolean Selected, Enabled;

                public MenuItem(String Text, String Item, Boolean Selected, Boolean Enabled)
                {
                    this.Text = Text;
                    this.Item = Item;
                    this.Selected = Selected;
                    this.Enabled = Enabled;
                }
            }
        }

		public sealed class SenseNumericBox
		{
		}

		public sealed class SenseTimeBox
		{
		}

        /// <summary>
        /// Fonts and text routines grouped by the surface they draw on; each group's Draw class
        /// picks a font and colour and hands the rest to DrawText.
        /// </summary>
        public sealed class SenseFont
        {
            /// <summary>
            /// Shared grey for disabled text across the groups below, so they change together.
            /// </summary>
            static readonly Color DisabledText = Color.DarkGray;

            /// <summary>
            /// One line of text, vertically centred in rect and cut with an ellipsis when too long.
            /// </summary>
            static void DrawText(Graphics g, string text, Font font, Color color, Rectangle rect, StringAlignment alignment)
            {
                // Brush and format are created and disposed per call; a null text is drawn as an
                // empty string.
                using (SolidBrush brush = new SolidBrush(color))
                using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap) { Alignment = alignment, LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
                    g.DrawString(text ?? "", font, brush, rect, format);
            }

            /// <summary>
            /// Measures a panel's primary line and smaller secondary line once, so LayoutText only
            /// places rectangles. Both lines start at the left margin; the secondary sits directly
            /// under the primary, or takes the primary's place when there is no primary text.
            /// </summary>
            public struct PanelTextLayout
            {
                public PanelTextLayout(string primaryText, string secondaryText) : this()
                {
                    PrimaryText = primaryText;
                    SecondaryText = secondaryText;
                    // Empty and null both count as absent, so an empty string takes no vertical
                    // space.
                    HasPrimaryText = !string.IsNullOrEmpty(primaryText);
                    HasSecondaryText = !string.IsNullOrEmpty(secondaryText);
                    PanelTextLeft = Resolution.LRMargin;
                    // Both rectangles share the wider measured width; a null text measures as
                    // empty. Primary 80 px and secondary 60 px give 80.
                    PanelTextWidth = Math.Max(TextRenderer.MeasureText(primaryText ?? "", Panel.PrimaryFont).Width, TextRenderer.MeasureText(secondaryText ?? "", Panel.SecondaryFont).Width);
                    PrimaryTextTop = Resolution.LRMargin;
                    // With margin M and a primary font 16 px high the secondary line starts at M +
                    // 16; with no primary text it starts at M.
                    SecondaryTextTop = PrimaryTextTop + (HasPrimaryText ? Panel.PrimaryFont.Height : 0);
                    // Zero when there is no secondary text, so the line takes no space.
                    SecondaryTextHeight = HasSecondaryText ? Panel.SecondaryFont.Height : 0;
                }

                internal readonly string PrimaryText, SecondaryText;

                public bool HasPrimaryText { get; }
                public bool HasSecondaryText { get; }
                public int PanelTextLeft { get; }
                public int PanelTextWidth { get; }
                public int PrimaryTextTop { get; }
                public int SecondaryTextTop { get; }
                public int SecondaryTextHeight { get; }
            }

            public sealed class Calendar
            {
                static public Font DayFont { get; } = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Regular);
                public sealed class Draw
                {
                    public static void DayText(Graphics g, string text, Rectangle rect, bool highlighted, bool enabled)
                    {
                        // Disabled takes priority over highlighted: a disabled, highlighted day is
                        // drawn grey, not white.
                        DrawText(g, text, DayFont, !enabled ? DisabledText : highlighted ? Color.White : Color.Black, rect, StringAlignment.Center);
                    }
                }
            }

            public sealed class Control
            {
                static public Font DefaultFont { get; } = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Regular);
                static public Font HeaderFont { get; } = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Bold);
                static public Font LabelFont { get; } = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Regular);
                static public Font NumericFont { get; } = new Font(FontFamily.GenericSansSerif, 12f, FontStyle.Bold);
                static public Font OnOffFont { get; } = new Font(FontFamily.GenericSansSerif, 7f, FontStyle.Bold);

                public sealed class Draw
                {
                    public static void ButtonText(Graphics g, string text, Rectangle rect, bool enabled, bool flat)
                    {
                        DrawText(g, text, DefaultFont, enabled ? Color.Black : DisabledText, rect, StringAlignment.Center);
                    }

                    public static void ComboText(Graphics g, string text, Rectangle rect, bool highlighted, bool enabled)
                    {
                        // Highlight turns the text the dark selection colour on the white box,
                        // unlike the panel combo, which turns it white.
                        DrawText(g, text, DefaultFont, !enabled ? DisabledText : highlighted ? SenseColors.Selection_Dark : Color.Black, rect, StringAlignment.Near);
                    }

                    public static void ComboDropdownText(Graphics g, string text, Rectangle rect, bool highlighted)
                    {
                        // No enabled flag: dropdown rows always use the enabled colours, white
                        // when highlighted.
                        DrawText(g, text, DefaultFont, highlighted ? Color.White : Color.Black, rect, StringAlignment.Near);
                    }

                    public static void DefaultText(Graphics g, string text, Rectangle rect, bool enabled)
                    {
                        DrawText(g, text, DefaultFont, enabled ? Color.Black : DisabledText, rect, StringAlignment.Near);
                    }

                    /// <summary>
                    /// Bypasses DrawText, so the text wraps within availRect and is neither
                    /// vertically centred nor trimmed with an ellipsis.
                    /// </summary>
                    public static void MultilinedText(Graphics g, string text, Rectangle availRect, bool enabled)
                    {
                        using (SolidBrush brush = new SolidBrush(enabled ? Color.Black : DisabledText))
                            g.DrawString(text ?? "", DefaultFont, brush, availRect);
                    }

                    public static void HeaderText(Graphics g, string text, Rectangle rect)
                    {
                        // The header text is inset by the left/right margin on both sides, so it
                        // does not touch the edges of rect.
                        DrawText(g, text, HeaderFont, Color.White, Rectangle.FromLTRB(rect.Left + Resolution.LRMargin, rect.Top, rect.Right - Resolution.LRMargin, rect.Bottom), StringAlignment.Near);
                    }

                    public static void LabelText(Graphics g, string text, Rectangle rect, HorizontalAlignment textAlign, bool enabled)
                    {
                        // Center maps to Center, Right to Far, and anything else, including Left,
                        // to Near.
                        StringAlignment alignment = textAlign == HorizontalAlignment.Center ? StringAlignment.Center : textAlign == HorizontalAlignment.Right ? StringAlignment.Far : StringAlignment.Near;
                        DrawText(g, text, LabelFont, enabled ? Color.Black : DisabledText, rect, alignment);
                    }

                    public static void NumericText(Graphics g, string text, Rectangle rect, bool highlighted)
                    {
                        DrawText(g, text, NumericFont, highlighted ? SenseColors.Selection_Dark : Color.Black, rect, StringAlignment.Center);
                    }

                    /// <summary>
                    /// The label is always ON or OFF; only its colour follows enabled, white
                    /// normally and grey when disabled.
                    /// </summary>
                    public static void OnOffText(Graphics g, Rectangle availRect, bool on, bool enabled)
                    {
                        DrawText(g, on ? "ON" : "OFF", Control.OnOffFont, enabled ? Color.White : DisabledText, availRect, StringAlignment.Center);
                    }

                    public sealed class Designer
                    {
                        /// <summary>
                        /// Design-time variant, always drawn as enabled.
                        /// </summary>
                        public static void OnOffText(Graphics g, Rectangle availRect, bool on)
                        {
                            Draw.OnOffText(g, availRect, on, true);
                        }
                    }
                }
            }

            public sealed class FSControl
            {
                static public Font NumericFont { get; } = new Font(FontFamily.GenericSansSerif, 24f, FontStyle.Bold);
                static public Font TimeFont { get; } = new Font(FontFamily.GenericSansSerif, 24f, FontStyle.Bold);
                static public Font TimeColonFont { get; } = new Font(FontFamily.GenericSansSerif, 24f, FontStyle.Bold);
                static public Font TimeAmPmFont { get; } = new Font(FontFamily.GenericSansSerif, 12f, FontStyle.Bold);

                public sealed class Draw
                {
                    public static void NumericText(Graphics g, string text, Rectangle rect, bool highlighted)
                    {
                        DrawText(g, text, NumericFont, highlighted ? SenseColors.Selection_Dark : Color.Black, rect, StringAlignment.Center);
                    }

                    /// <summary>
                    /// Splits rect into two halves: the first value goes in the left half and the
                    /// second in the right, each with its own highlight, then a colon is centred
                    /// over the whole rectangle so it falls on the seam. For an odd width such as
                    /// 101 the left half is 50 and the right 51.
                    /// </summary>
                    public static void TimeText(Graphics g, bool flat, string first, string second, Meridiem amPm, Rectangle rect, bool firstHighlighted, bool secondHighlighted)
                    {
                        int half = rect.Width / 2;
                        NumericText(g, first, new Rectangle(rect.Left, rect.Top, half, rect.Height), firstHighlighted);
                        NumericText(g, second, new Rectangle(rect.Left + half, rect.Top, rect.Width - half, rect.Height), secondHighlighted);
                        DrawText(g, ":", TimeFont, Color.Black, rect, StringAlignment.Center);
                    }
                }
            }

            public sealed class MessageBox
            {
                static public Font ButtonFont { get; } = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Regular);

                public sealed class Draw
                {
                    public static void ButtonText(Graphics g, string text, Rectangle rect, bool enabled, bool highlighted)
                    {
                        DrawText(g, text, ButtonFont, !enabled ? DisabledText : highlighted ? Color.White : Color.Black, rect, StringAlignment.Center);
                    }

                    public static void CaptionText(Graphics g, string text, Rectangle rect)
                    {
                        // The caption reuses Control.HeaderFont, so changing that font changes
                        // both.
                        DrawText(g, text, Control.HeaderFont, Color.White, rect, StringAlignment.Near);
                    }
                }
            }

            public sealed class Panel
            {
                static public Font DividerFont { get; } = new Font(FontFamily.GenericSansSerif, 7f, FontStyle.Bold);
                static public Font MenuFont { get; } = new Font(FontFamily.GenericSansSerif, 10f, FontStyle.Regular);
                static public Font PrimaryFont { get; } = new Font(FontFamily.GenericSansSerif, 10f, FontStyle.Regular);
                static public Font ScrollFont { get; } = new Font(FontFamily.GenericSansSerif, 9f, FontStyle.Bold);
                static public Font ScrollFontLarge { get; } = new Font(FontFamily.GenericSansSerif, 14f, FontStyle.Bold);
                static public Font SecondaryFont { get; } = new Font(FontFamily.GenericSansSerif, 7f, FontStyle.Regular);

                public sealed class Draw
                {
                    public static void ComboText(Graphics g, string text, Rectangle rect, bool highlighted, bool enabled)
                    {
                        // Highlight turns the text white, matching DropdownEntry, which fills the
                        // selection gradient behind a selected entry before drawing this text.
                        DrawText(g, text, PrimaryFont, !enabled ? DisabledText : highlighted ? Color.White : Color.Black, rect, StringAlignment.Near);
                    }

                    public static void DividerText(Graphics g, string text, Rectangle rect)
                    {
                        // Same margin inset as the control header, in the smaller divider font.
                        DrawText(g, text, DividerFont, Color.White, Rectangle.FromLTRB(rect.Left + Resolution.LRMargin, rect.Top, rect.Right - Resolution.LRMargin, rect.Bottom), StringAlignment.Near);
                    }

                    public static void LabelText(Graphics g, string text, StringAlignment textAlign, Rectangle rect, bool enabled)
                    {
                        // Takes a StringAlignment directly, where Control.Draw.LabelText converts
                        // from HorizontalAlignment.
                        DrawText(g, text, PrimaryFont, enabled ? Color.Black : DisabledText, rect, textAlign);
                    }

                    public static void NumericText(Graphics g, string text, Rectangle rect, bool highlighted)
                    {
                        DrawText(g, text, PrimaryFont, highlighted ? Color.White : Color.Black, rect, StringAlignment.Center);
                    }

                    public static void OnOffText(Graphics g, Rectangle availRect, bool on, bool enabled)
                    {
                        // Delegates to the control version, so panel and control switches share
                        // one font and colour rule.
                        Control.Draw.OnOffText(g, availRect, on, enabled);
                    }

                    /// <summary>
                    /// The smaller grey line under a panel's primary text.
                    /// </summary>
                    internal static void SecondaryText(Graphics g, string text, Rectangle rect)
                    {
                        DrawText(g, text, SecondaryFont, Color.Gray, rect, StringAlignment.Near);
                    }

                    public static void MenuText(Graphics g, PanelTextLayout layout)
                    {
                        // MenuText and PanelText differ only in the primary font; the secondary
                        // line is drawn the same way in both.
                        LayoutText(g, layout, MenuFont);
                    }

                    public static void PanelText(Graphics g, PanelTextLayout layout)
                    {
                        LayoutText(g, layout, PrimaryFont);
                    }

                    /// <summary>
                    /// The layout's primary line in the given font and its secondary line under it,
                    /// at the places the layout worked out.
                    /// </summary>
                    static void LayoutText(Graphics g, PanelTextLayout layout, Font primaryFont)
                    {
                        // The primary rectangle's height is the gap to the secondary line's top,
                        // which PanelTextLayout set to PrimaryFont's height.
                        if (layout.HasPrimaryText)
                            DrawText(g, layout.PrimaryText, primaryFont, Color.Black, new Rectangle(layout.PanelTextLeft, layout.PrimaryTextTop, layout.PanelTextWidth, layout.SecondaryTextTop - layout.PrimaryTextTop), StringAlignment.Near);
                        if (layout.HasSecondaryText)
                            SecondaryText(g, layout.SecondaryText, new Rectangle(layout.PanelTextLeft, layout.SecondaryTextTop, layout.PanelTextWidth, layout.SecondaryTextHeight));
                    }

                    public static void ScrollText(Graphics g, string text, Rectangle rect, bool enabled)
                    {
                        DrawText(g, text, ScrollFont, enabled ? Color.Black : DisabledText, rect, StringAlignment.Center);
                    }

                    public static void TimeDesignator(Graphics g, string timeDesignator, int yPos, int panelWidth)
                    {
                        // Right-aligned between the two margins of a panel of the given width, one
                        // secondary-font line tall, starting at yPos.
                        DrawText(g, timeDesignator, SecondaryFont, Color.Gray, Rectangle.FromLTRB(Resolution.LRMargin, yPos, panelWidth - Resolution.LRMargin, yPos + SecondaryFont.Height), StringAlignment.Far);
                    }
                }
            }
        }

		/// <summary>
		/// Image helpers: loading and sizing imaging-API images, plus the shapes for controls,
		/// full-screen controls and panels. Whole supplies the target area to routines that get no
		/// rectangle.
		/// </summary>
		public sealed class SenseImage
		{
			/// <summary>
			/// Releases the image only when it implements IDisposable; otherwise, null included,
			/// since the as-cast yields null, the call does nothing.
			/// </summary>
			public static void ReleaseIImage(IImage image)
			{
				IDisposable disposable = image as IDisposable;
				if (disposable != null)
					disposable.Dispose();
			}

			/// <summary>
			/// A picture embedded in the library under the name, such as "about".
			/// </summary>
			public static IImage GetIImageFromResource(string name)
			{
				// The resource name is the library prefix, then name, then .png; the using block
				// closes the stream once CreateImageFromStream returns.
				using (System.IO.Stream stream = typeof(SenseAPIs).Assembly.GetManifestResourceStream("BribeRia.SenseSDK.Resources." + name + ".png"))
					return ImagingFactory.CreateImageFromStream(stream);
			}

			public static Size GetIImageSize(IImage image)
			{
				// ImageInfo is filled through ref, and its dimensions are cast to int for the
				// Size.
				ImageInfo info = new ImageInfo();
				image.GetImageInfo(ref info);
				return new Size((int)info.Width, (int)info.Height);
			}

			public static void DrawTransparentImage(Graphics g, Image image, Rectangle rect)
			{
				g.DrawImageTransparent(image, rect);
			}

			/// <summary>
			/// What the Graphics draws on, for the members that take no rectangle.
			/// </summary>
			static Rectangle Whole(Graphics g)
			{
				// VisibleClipBounds is a RectangleF, and rounding gives whole pixels; during a
				// paint limited to part of a surface it covers only the visible clip.
				return Rectangle.Round(g.VisibleClipBounds);
			}

			public sealed class Control
			{
				public sealed class Draw
				{
					public static void ComboDropdownImage(Graphics g, Rectangle rect)
					{
						// A downward triangle centred in rect: side is a third of the shorter
						// edge, the base spans twice side and the height is side. A 30×30 rect
						// gives side 10, a base from cx−10 to cx+10 at cy−5, and the tip at cy+5.
						int side = Math.Min(rect.Width, rect.Height) / 3;
						int cx = rect.Left + rect.Width / 2, cy = rect.Top + rect.Height / 2;
						g.FillPolygon(Brushes.Gray, new[] { new Point(cx - side, cy - side / 2), new Point(cx + side, cy - side / 2), new Point(cx, cy + side / 2) });
					}

					public static void HeaderImage(Graphics g, int screenWidth, int screenHeight)
					{
						// Fills the whole screen rectangle from the origin with the designer's
						// header gradient.
						Designer.HeaderImage(g, new Rectangle(0, 0, screenWidth, screenHeight));
					}

					public static void NumericImage(Graphics g, Rectangle rect, bool enabled, bool highlighted, bool left)
					{
						// Shrinks the area by 2 px on each side so the button face sits inside
						// rect; the symbol is drawn over that face.
						rect = Rectangle.Inflate(rect, -2, -2);
						ButtonImage(g, rect, highlighted, enabled, false);
						// Draws a minus when left is true and a plus otherwise. Arm is a quarter
						// of the shorter edge and the stroke a third of arm, at least 2: a 40×40
						// rect shrinks to 36×36, giving arm 9 and a 3 px pen.
						int arm = Math.Min(rect.Width, rect.Height) / 4;
						int cx = rect.Left + rect.Width / 2, cy = rect.Top + rect.Height / 2;
						using (Pen pen = new Pen(enabled ? Color.Black : Color.Gray, Math.Max(2, arm / 3)))
						{
							g.DrawLine(pen, cx - arm, cy, cx + arm, cy);
							if (!left)
								g.DrawLine(pen, cx, cy - arm, cx, cy + arm);
						}
					}

					public static void OnOffImage(Graphics g, Rectangle rect, bool on, bool highlighted, bool enabled)
					{
						// Disabled wins over on, so a disabled switch is light grey in either
						// state; on uses the selection colours, off a dark grey gradient.
						Color start = !enabled ? Color.LightGray : on ? SenseColors.Selection_Light : Color.FromArgb(150, 150, 150);
						Color end = !enabled ? Color.Silver : on ? SenseColors.Selection_Dark : Color.FromArgb(90, 90, 90);
						g.DrawGradientRoundedRectangle(rect, highlighted ? Color.White : Color.DimGray, start, end, new Size(rect.Height / 2, rect.Height / 2));
					}

					public static void ScrollImage(Graphics g)
					{
						// Fills the visible drawing area with the panel scroll gradient.
						Panel.Draw.ScrollImage(g, Whole(g));
					}

					/// <summary>
					/// A shadow falling from the top edge onto the scrolled content.
					/// </summary>
					public static void ScrollImageShadow(Graphics g)
					{
						Rectangle whole = Whole(g);
						// The band is Resolution.Scale(6) tall and fades from dim grey into the
						// list background colour.
						g.FillGradientRectangle(new Rectangle(whole.Left, whole.Top, whole.Width, Resolution.Scale(6)), Color.DimGray, SenseColors.List_Background, FillDirection.TopToBottom);
					}

					public static void ScrollIndicator(Graphics g, Rectangle rect)
					{
						g.DrawRoundedRectangleAlpha(Color.DimGray, Color.Gray, rect, new Size(rect.Width, rect.Width), 160);
					}

					public static void TrackbarImageBase(Graphics g, Rectangle rect, bool highlighted)
					{
						Panel.Draw.TrackbarImageBase(g, rect, highlighted);
					}

					/// <summary>
					/// A rounded face, green while pressed, grey when disabled.
					/// </summary>
					internal static void ButtonImage(Graphics g, Rectangle rect, bool pressed, bool enabled, bool focused)
					{
						// Disabled takes priority over pressed; focus changes only the outline, to
						// the dark selection colour, and corners are a quarter of the height.
						Color start = !enabled ? Color.Gainsboro : pressed ? SenseColors.Selection_Light : Color.White;
						Color end = !enabled ? Color.Silver : pressed ? SenseColors.Selection_Dark : Color.LightGray;
						g.DrawGradientRoundedRectangle(rect, focused ? SenseColors.Selection_Dark : Color.DimGray, start, end, new Size(rect.Height / 4, rect.Height / 4));
					}

					/// <summary>
					/// Everything is sized from box.Width, so the height is not used. For a 20 px
					/// box the pen is 3 px and the tick runs through (L+4, T+10), (L+8, B−5) and
					/// (R−4, T+4).
					/// </summary>
					internal static void CheckboxImage(Graphics g, Rectangle box, bool on, bool enabled)
					{
						int side = box.Width;
						g.DrawRoundedRectangle(enabled ? Color.DimGray : Color.LightGray, Color.White, box, new Size(side / 4, side / 4));
						if (on)
							using (Pen pen = new Pen(enabled ? SenseColors.Selection_Dark : Color.Gray, Math.Max(2, side / 6)))
								g.DrawLines(pen, new[] { new Point(box.Left + side / 5, box.Top + side / 2), new Point(box.Left + side * 2 / 5, box.Bottom - side / 4), new Point(box.Right - side / 5, box.Top + side / 5) });
					}

					/// <summary>
					/// When on, the dot is the circle shrunk by a quarter of its size on each side,
					/// so a 20 px circle gets a 10 px dot.
					/// </summary>
					internal static void RadioImage(Graphics g, Rectangle circle, bool on, bool enabled)
					{
						using (Pen pen = new Pen(enabled ? Color.DimGray : Color.LightGray))
						{
							g.FillEllipse(Brushes.White, circle);
							g.DrawEllipse(pen, circle);
						}
						if (on)
							using (SolidBrush brush = new SolidBrush(enabled ? SenseColors.Selection_Dark : Color.Gray))
								g.FillEllipse(brush, Rectangle.Inflate(circle, -circle.Width / 4, -circle.Height / 4));
					}

					/// <summary>
					/// Design-time wrappers that call the run-time routines in the enabled,
					/// unhighlighted state, so the designer shows the idle look.
					/// </summary>
					public sealed class Designer
					{
						public static void ButtonImage(Graphics g, Rectangle rect)
						{
							Draw.ButtonImage(g, rect, false, true, false);
						}

						public static void CheckboxImage(Graphics g, bool highlighted, bool value)
						{
							Draw.CheckboxImage(g, Whole(g), value, true);
						}

						public static void ComboImage(Graphics g, Rectangle rect)
						{
							Draw.ComboDropdownImage(g, rect);
						}

						public static void HeaderImage(Graphics g, Rectangle rect)
						{
							g.FillGradientRectangle(rect, Color.FromArgb(80, 80, 80), Color.Black, FillDirection.TopToBottom);
						}

						public static void NumericImage(Graphics g, Rectangle rect, bool left)
						{
							Draw.NumericImage(g, rect, true, false, left);
						}

						public static void OnOffImage(Graphics g, Rectangle rect, bool on, bool left)
						{
							Draw.OnOffImage(g, rect, on, false, true);
						}

						public static void RadioImage(Graphics g, bool highlighted, bool selected)
						{
							Draw.RadioImage(g, Whole(g), selected, true);
						}

						public static void ScrollImage(Graphics g)
						{
							Draw.ScrollImage(g);
						}

						public static void ScrollImageShadow(Graphics g)
						{
							Draw.ScrollImageShadow(g);
						}

						public static void TextboxImage(Graphics g, Rectangle rect)
						{
							g.DrawRoundedRectangle(Color.DimGray, Color.White, rect, new Size(rect.Height / 4, rect.Height / 4));
						}

						public static void TrackbarImage(Graphics g, Rectangle rect, bool left, int currValue)
						{
							Draw.TrackbarImageBase(g, rect, false);
							// The filled part is currValue percent of the width, on a band a
							// quarter of the height placed three eighths down. For a 200×40 rect
							// and currValue 25 that is width 50, top 15, height 10, exactly the
							// track TrackbarImageBase draws for that height.
							g.FillGradientRectangle(new Rectangle(rect.Left, rect.Top + rect.Height * 3 / 8, rect.Width * currValue / 100, rect.Height / 4), SenseColors.Selection_Light, SenseColors.Selection_Dark, FillDirection.TopToBottom);
						}
					}
				}
			}

			public sealed class FSControl
			{
				public sealed class Draw
				{
					public static void NumericImage(Graphics g, Rectangle rect, bool highlighted, bool enabled, bool left)
					{
						Control.Draw.NumericImage(g, rect, enabled, highlighted, left);
					}

					public static void TimeImage(Graphics g, Rectangle rect, bool firstHighlighted, bool firstHot, bool secondHighlighted, bool secondHot, bool enabled, bool left, Meridiem amPm)
					{
						int half = rect.Width / 2;
						// Two button faces split like FSControl's time text; each half's
						// highlighted flag picks the pressed look, and its hot flag picks the
						// focus outline.
						Control.Draw.ButtonImage(g, new Rectangle(rect.Left, rect.Top, half, rect.Height), firstHighlighted, enabled, firstHot);
						Control.Draw.ButtonImage(g, new Rectangle(rect.Left + half, rect.Top, rect.Width - half, rect.Height), secondHighlighted, enabled, secondHot);
					}

					public sealed class Designer
					{
						public static void NumericImage(Graphics g, Rectangle rect, bool left)
						{
							Draw.NumericImage(g, rect, false, true, left);
						}

						public static void TimeImage(Graphics g, Rectangle rect, bool firstHot, bool secondHot, Meridiem amPm)
						{
							Draw.TimeImage(g, rect, false, firstHot, false, secondHot, true, false, amPm);
						}
					}
				}
			}

			public sealed class Panel
			{
				public sealed class Draw
				{
					public static void DividerImage(Graphics g, int y, int panelWidth)
					{
						// The height is SensePanelDividerItem.DividerHeight scaled for the screen;
						// the band spans the full panel width from y.
						g.FillGradientRectangle(new Rectangle(0, y, panelWidth, Resolution.Scale(SensePanelDividerItem.DividerHeight)), Color.FromArgb(120, 120, 120), Color.FromArgb(70, 70, 70), FillDirection.TopToBottom);
					}

					public static void NumericImageState(Graphics g, Rectangle rect, bool left, bool enabled)
					{
						Control.Draw.NumericImage(g, rect, enabled, false, left);
					}

					public static void ScrollImage(Graphics g, Rectangle rect)
					{
						g.FillGradientRectangle(rect, Color.White, Color.Gainsboro, FillDirection.TopToBottom);
					}

					public static void TimePanelNumbers(Graphics g, Rectangle rect, Time time)
					{
						SenseFont.Panel.Draw.NumericText(g, time.Text, rect, false);
					}

					public static void SelectedImage(Graphics g, Rectangle rect)
					{
						g.FillGradientRectangle(rect, SenseColors.Selection_Light, SenseColors.Selection_Dark, FillDirection.TopToBottom);
					}

					public static void SeparatorImage(Graphics g, int y, int panelWidth)
					{
						// Passes a one-pixel rectangle at y; the Rectangle overload draws on the
						// row Bottom − 1, which here is y itself.
						SeparatorImage(g, new Rectangle(0, y, panelWidth, 1));
					}

					public static void SeparatorImage(Graphics g, Rectangle rect)
					{
						g.DrawLine(Pens.LightGray, rect.Left, rect.Bottom - 1, rect.Right, rect.Bottom - 1);
					}

					public static void ThumbnailImage(Graphics g, Image image, Size targetSize, Rectangle panelRect)
					{
						g.DrawImageTransparent(image, ThumbnailRect(targetSize, panelRect));
					}

					public static void ThumbnailIImage(Graphics g, IImage image, Size targetSize, Rectangle panelRect)
					{
						g.DrawImageAlphaChannel(image, ThumbnailRect(targetSize, panelRect));
					}

					public static void TrackbarImageBase(Graphics g, Rectangle rect, bool highlighted)
					{
						int h = Math.Max(2, rect.Height / 4);
						// The track is a quarter of rect's height, at least 2, and centred
						// vertically: a 40 px rect gives h 10 with its top 15 px down.
						Rectangle track = new Rectangle(rect.Left, rect.Top + (rect.Height - h) / 2, rect.Width, h);
						g.DrawRoundedRectangle(highlighted ? SenseColors.Selection_Dark : Color.Gray, Color.Gainsboro, track, new Size(h, h));
					}

					/// <summary>
					/// A thumbnail of targetSize at the left of the panel, centred vertically.
					/// </summary>
					static Rectangle ThumbnailRect(Size targetSize, Rectangle panelRect)
					{
						// A 60 px panel and a 40 px thumbnail put the top 10 px below the panel's
						// top; a thumbnail taller than the panel gets a negative offset and
						// overhangs both edges.
						return new Rectangle(new Point(panelRect.Left + Resolution.LRMargin, panelRect.Top + (panelRect.Height - targetSize.Height) / 2), targetSize);
					}
				}

				public sealed class Resolve
				{
				}
			}
		}
	}
}
