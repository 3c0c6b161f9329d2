/*
 * Shows a touch-scrolled list of IItem objects, painting them into an off-screen bitmap that
 * OnPaint copies to the screen. A vertical drag moves the scroll state, which is topIndex plus the
 * pixel offset top. Releasing the drag coasts and then springs back, and dragging the indicator
 * bar scrolls in proportion to the list height. A horizontal drag of more than a third of the
 * width enters the focused item's ChildItems or returns a level. Each level is saved on a stack,
 * and the change between levels is animated.
 */
namespace DalbeRex.PPC.SliderList
{
	using System;
	using System.Drawing;
	using System.Collections;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Collections.Generic;


	public class SliderList : System.Windows.Forms.UserControl
	{
		#region designer code

		private System.ComponentModel.IContainer components = null;

		protected override void Dispose( bool disposing )
		{
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			if( disposing )
				DisposeGraphicObjects();
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// SliderList
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.BackColor = System.Drawing.Color.Black;
			this.Name = "SliderList";
			this.ResumeLayout(false);
		}
		#endregion


		public event ItemFocused OnItemFocused;


		#region ItemStack class - hack für SlideToChildren/SlideToParent
		/// <summary>
		/// Snapshot of one level taken by Push: its list, scroll state and the index of its focused
		/// item, which Pop uses to restore focus.
		/// </summary>
		private class ItemStack
		{
			public int Top;
			public int TopIndex;
			public int Bottom;
			public int focusedIndex;
			public List<IItem> Items;
		}

		private List<ItemStack> stack = new List<ItemStack>();
		#endregion


		#region OwnBuffering
		/// <summary>
		/// bmp is the back buffer that gBmp draws into. oldBmp gets a copy of the screen being
		/// left, and pushPopBitmap gets the screen being entered; they are the two layers of the
		/// slide animation. All are rebuilt at control size on resize.
		/// </summary>
		private Bitmap bmp = null;
		private Bitmap oldBmp = null;
		private Bitmap pushPopBitmap = null;
		private Graphics gBmp = null;

		#endregion


		#region private properties
		// Nicht die Properties nehmen sondern das Zeugs intern halten weil während OnPaint
		// kein externer Zugriff erlaubt sein soll!
		
		private  System.Drawing.Bitmap indicatorBitmap = null;
		/// <summary>
		/// Index of the first item drawn. top is that item's offset from the upper edge, zero or
		/// negative except at index 0 when the list is pulled past its start.
		/// </summary>
		private int topIndex = 0;
		private int top = 0;
		/// <summary>
		/// Row just below the last drawn item, set by each PaintInGraphics run and compared with
		/// maxHeight by Slide's spring-back.
		/// </summary>
		private int bottom = 0;
		private int oldY = 0;
		private int oldX = 0;
		private int initialY = 0;
		private int accell = 0;
		private bool sliding = false;
		private bool scrolling = false;
		private bool pushPopAnimation = false;
		private Brush indicatorBrush = null;
		private int maxHeight = 0;
		private int listHeight = 0;
		private int visibleCount = 0;
		private bool showIndicator = true;
		private Color indicatorColor = Color.Yellow;

		private List<IItem> items = new List<IItem>();
		private IItem focusedItem = null;
		#endregion


		#region public properties
		public Bitmap IndicatorBitmap
		{
			get
			{
				return this.indicatorBitmap;
			}
			set
			{
				this.indicatorBitmap = value;
			}
		}


		public int TopIndex
		{
			get
			{
				return this.topIndex;
			}
			set
			{
				this.topIndex = value;
				// Clearing offset and velocity puts the chosen item exactly at the upper edge.
				this.accell = 0;
				this.top = 0;
				this.Invalidate();
				
			}
		}


		public bool ShowIndicator
		{
			get
			{
				return this.showIndicator;
			}
			set
			{
				this.showIndicator = value;
			}
		}


		public Color IndicatorColor
		{
			get
			{
				return indicatorColor;
			}
			set
			{
				this.indicatorColor = value;
				if(indicatorBrush != null)
					indicatorBrush.Dispose();
				indicatorBrush = new SolidBrush(value);
			}
		}


		public IItem FocusedItem
		{
			get
			{
				return this.focusedItem;
			}
			set
			{
				this.focusedItem = value;
				ScrollInView(this.focusedItem);
			}
		}


		public bool ShouldSerializeItems()
		{
			// Damit der Visual Studio Designer nix anzeigt
			return false;
		}

		private Image backgroundImage = null;
		public Image BackgroundImage
		{
			get
			{
				return backgroundImage;
			}
			set
			{
				backgroundImage = value;
			}
		}
#endregion


		public  SliderList()
		{
			InitializeComponent();
			
			CreateGraphicObjects();

			// Daten resetten
			this.topIndex = 0;
			this.top = 0;
			this.bottom = 0;
		}


		~SliderList()
		{
			this.sliding = false;
			System.Threading.Thread.Sleep(200);
			DisposeGraphicObjects();
		}

		private void CreateGraphicObjects()
		{
			indicatorBrush =  new SolidBrush(this.indicatorColor);

			if(bmp != null)
			{
				gBmp.Dispose();
				bmp.Dispose();
				bmp = null;
				oldBmp.Dispose();
				pushPopBitmap.Dispose();
				pushPopBitmap = null;
				oldBmp = null;
			}

			if(this.Width > 0 && this.Height> 0)
			{
				// Für Double-Buffering
				bmp = new Bitmap(this.Width, this.Height);
				oldBmp = new Bitmap(this.Width, this.Height);
				pushPopBitmap = new Bitmap(this.Width, this.Height);
				gBmp = Graphics.FromImage(bmp);
			}
		}

		private void DisposeGraphicObjects()
		{
			if(indicatorBrush != null)
			{
				indicatorBrush.Dispose();
				indicatorBrush = null;
			}
			if(bmp != null)
			{
				gBmp.Dispose();
				bmp.Dispose();
				bmp = null;
				oldBmp.Dispose();
				oldBmp = null;
				pushPopBitmap.Dispose();
				pushPopBitmap = null;
			}
		}


		#region manage items
		public void AddItem(IItem Item)
		{
			items.Add(Item);
			GetMaxHeight();
			this.Invalidate();
		}

		/// <summary>
		/// Kelper für ParentItems
		/// </summary>
		/// <param name="Item"></param>
		/// <returns></returns>
		internal int IndexOf(IItem Item)
		{
			return items.IndexOf(Item);
		}

		/// <summary>
		/// Kelper für ParentItems
		/// </summary>
		/// <param name="Index"></param>
		/// <param name="Item"></param>
		internal void InsertItem(int Index, IItem Item)
		{
			items.Insert(Index, Item);
			GetMaxHeight();
			this.Invalidate();
		} 

		public void RemoveItem(IItem Item)
		{
			items.Remove(Item);
			GetMaxHeight();
			this.Invalidate();
		}
		#endregion


		#region Events
		/// <summary>
		/// Sums the visible item heights and counts them, then caps the sum at the control height
		/// for maxHeight. With height 300, three visible items of 120 give listHeight 360 and
		/// maxHeight 300.
		/// </summary>
		private void GetMaxHeight()
		{
			int y;
			bool overflow = false;
			this.listHeight = 0;
			this.visibleCount = 0;

			for(y = 0; y < items.Count; y++)
			{
				if(items[y].Visible == true)
				{
					this.listHeight += items[y].Height;
					overflow = this.listHeight > this.Height;
					this.visibleCount++;
				}
			}

			if(overflow == true)
				this.maxHeight = this.Height;
			else
				this.maxHeight = this.listHeight;
		}


		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);

			DisposeGraphicObjects();
			CreateGraphicObjects();
				
			GetMaxHeight();
			this.Invalidate();
		}


		/// <summary>
		/// Left empty because OnPaint covers the whole surface with the buffer copy.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}


		protected override void OnPaint(PaintEventArgs e)
		{
			if(this.updateCounter > 0)
				return;

			if( this.bmp != null )
			{
				// During a push or pop animation the animation loops compose frames in bmp
				// themselves, so the buffer is only copied here.
				if( this.pushPopAnimation == false )
				{
					gBmp.Clear( this.BackColor );
					if( backgroundImage != null )
						gBmp.DrawImage(backgroundImage, 0,0);

					PaintInGraphics();
				}

				e.Graphics.DrawImage(bmp, 0, 0);
			}
		}


		private int updateCounter = 0;
		/// <summary>
		/// Calls nest through a counter. Every EndUpdate invalidates, but painting resumes only at
		/// zero.
		/// </summary>
		public void BeginUpdate()
		{
			updateCounter++;
		}
		public void EndUpdate()
		{
			updateCounter--;
			this.Invalidate();
		}



		/// <summary>
		/// Draws visible items from topIndex at offset top downward until the control is filled or
		/// the list ends. Each item is narrowed by the indicator strip plus one pixel.
		/// </summary>
		private void PaintInGraphics() 
		{
			bool more = true;
			int j, k;
			int l, max;

			if( bmp == null )
				return;

			if( items.Count == 0 )
				return;

			// note that bottom calculation may require minheight of 
			// control to show all items

			this.bottom = this.top;
			j = topIndex;
			k = 0;
			if(showIndicator == true)
			{
				k = this.Width/15;
				if(this.indicatorBitmap != null)
					k = indicatorBitmap.Width;
			}
			while (more)
			{
				if(items[j].Visible == true)
				{
					items[j].Paint(gBmp, this.bottom, this.Width - k - 1);
					this.bottom += items[ j].Height;
				}
				j +=1;
				more = bottom < this.Height && j < items.Count;
			}

			if(showIndicator == true)
			{
				// Indicator anzeigen
				if(indicatorBitmap == null)
				{
					// The bar is the height divided by the visible count, at least a tenth of the
					// height, and moves linearly with topIndex. Height 300 with ten items gives
					// length 30, and topIndex 5 places it at 270 / 10 * 5 = 135.
					l = this.Height / Math.Max(visibleCount, 1);
					if(l < this.Height / 10)
						l = this.Height / 10;
					max = (int)((float)(this.Height - l) / items.Count * topIndex);
					indicatorRect = new Rectangle(this.Width - k, max, k, l);
					gBmp.FillRectangle(indicatorBrush, indicatorRect);
				}
				else
				{
					l = indicatorBitmap.Height;
					max = (int)((float)(this.Height - l) / items.Count * topIndex);
					Microsoft.Drawing.GraphicsExtension.DrawImageTransparent(gBmp, indicatorBitmap,
						indicatorRect = new Rectangle(this.Width - k, max, k, l));
				}
			}
		}

		private Rectangle indicatorRect = new Rectangle();


		protected override void OnMouseDown(MouseEventArgs e)
		{
			// Slide pumps messages with DoEvents, so a touch can arrive mid-slide; clearing
			// sliding ends its coasting loop.
			this.sliding = false;
			this.scrolling = false;

			if(e.Button == MouseButtons.Left)
			{
				this.oldY = e.Y;
				this.oldX = e.X;
				this.initialY = e.Y;
				this.accell = 0;
				if(indicatorRect.Contains(e.X, e.Y))
					this.scrolling = true;
			}

			base.OnMouseDown (e);
		}


		protected override void OnMouseMove(MouseEventArgs e)
		{
			int y;
			if(e.Button == MouseButtons.Left)
			{
				if(this.scrolling)
				{
					// The content moves against the finger, scaled by listHeight / Height. In a
					// 1200-pixel list in a 300-pixel control, moving the bar down 10 pixels
					// scrolls 40 pixels forward.
					y = oldY - e.Y;
					this.oldY = e.Y;
					this.Scroll(y * this.listHeight/this.Height);
				}
				else
				{
					accell = e.Y - oldY;
					this.Scroll(this.accell);
					this.oldY = e.Y;
				}
			}
			base.OnMouseMove (e);
		}


		/// <summary>
		/// A horizontal move of more than a third of the width since the press enters children when
		/// moving left, or pops a saved level when moving right. Otherwise any velocity coasts, and
		/// under 15 pixels of vertical travel counts as a tap. A width of 240 gives an 80-pixel
		/// threshold.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Left)
			{
				if(this.scrolling)
				{
					this.scrolling = false;
					Slide();
				}
				else
				{
					// Defaultaktion löschen - falls was anderes ausgeführt wird
					bool act = false;

					// Dragrichtung ermitteln
					if(this.oldX - e.X > this.Width / 3)
					{
						SlideToChildren();
						act = true;
					}
					if(e.X - this.oldX > this.Width / 3)
					{
						if(this.stack.Count > 0)
						{
							this.sliding = false;
							this.scrolling = false;
							this.accell = 0;
							Pop();
							this.AnimateRight();
							act = true;
						}
					}

					if(act == false)
					{	
						if(this.accell != 0)
							this.Slide();
			    
						// Slide returns only when coasting and spring-back are done, so the tap is
						// hit-tested at the final position.
						if(this.abs(this.initialY - e.Y) < 15)
							this.ItemClicked(e.X, e.Y);
					}
				}
			}
			base.OnMouseUp (e);
		}


		public void SlideToChildren()
		{
			// Herunterdrücken und zu den Childitems konnekten
			if(focusedItem == null || focusedItem.ChildItems == null)
				return;

			this.sliding = false;
			this.scrolling = false;
			this.accell = 0;
			this.Push();
			this.AnimateLeft();
		}


		/// <summary>
		/// Paints the restored level into bmp and copies it to pushPopBitmap. It then slides that
		/// copy in from the left while oldBmp leaves to the right. The step grows by a pixel per
		/// frame up to half the width and then shrinks toward one, so the edge sits at 1, 3, 6, 10
		/// after the first four frames. pushPopAnimation keeps OnPaint from redrawing items
		/// meanwhile.
		/// </summary>
		private void AnimateRight()
		{
			this.pushPopAnimation = true;
			// Pushbitmap fertig machen
			gBmp.Clear( this.BackColor );
			PaintInGraphics();

			Graphics g = Graphics.FromImage(pushPopBitmap);
			g.DrawImage(bmp,0,0);
			// bmp(oldBmp) drehen und übergreifen lassen

			int x = 0;
			int y = 1;

			while(x < bmp.Width)
			{
				x += y;
				if(x < bmp.Width / 2)
					y++;
				else
					if(y > 1)
					y--;
				if(x > bmp.Width)
					x = bmp.Width;
				gBmp.DrawImage(pushPopBitmap, x - bmp.Width,0);
				gBmp.DrawImage(oldBmp, x,0);
				base.Invalidate();
				Application.DoEvents();
			}
			g.Dispose();
			this.pushPopAnimation = false;
			this.Invalidate();
		}


		private void AnimateLeft()
		{
			this.pushPopAnimation = true;
			// Pushbitmap fertig machen
			gBmp.Clear( this.BackColor );
			PaintInGraphics();

			Graphics g = Graphics.FromImage(pushPopBitmap);
			g.DrawImage(bmp,0,0);
			// bmp(oldBmp) drehen und übergreifen lassen

			int x = bmp.Width;
			int y = 1;

			while(x > 0)
			{
				x -= y;
				if(x > bmp.Width / 2)
					y++;
				else
					if(y > 1)
						y--;
				if(x < 0)
					x = 0;
				gBmp.DrawImage(oldBmp, x - bmp.Width,0);
				gBmp.DrawImage(pushPopBitmap, x,0);
				base.Invalidate();
				Application.DoEvents();
			}
			g.Dispose();
			this.pushPopAnimation = false;
			this.Invalidate();
		}


		/// <summary>
		/// Herunterdrücken und zur nächsthöheren Ebene wechseln
		/// </summary>
		private void Push()
		{
			// Must run before AnimateLeft, which needs the old screen in oldBmp and the children
			// in items. The child list object itself becomes items, so later AddItem or RemoveItem
			// calls change the focused item's ChildItems.
			Graphics g = Graphics.FromImage(oldBmp);
			g.DrawImage(bmp,0,0);
			g.Dispose();

			// alte Daten puffern
			ItemStack st = new ItemStack();
			st.Bottom = this.bottom;
			st.Top = this.top;
			st.TopIndex = this.topIndex;
			st.Items = this.items;
			st.focusedIndex = items.IndexOf(focusedItem);
			stack.Add(st);

			// Interne Daten ändern
			this.items = focusedItem.ChildItems;
			this.topIndex = 0;
			this.top = 0;
			this.bottom = 0;
			GetMaxHeight();

			focusedItem = null;
		}


		/// <summary>
		/// Hochdrücken und zur vorigen Ebene wechseln
		/// </summary>
		private void Pop()
		{
			// Runs before AnimateRight; it restores the newest snapshot, including focus by saved
			// index, and then drops it.
			if(stack.Count > 0)
			{
				// Alte Ansicht speichern
				Graphics g = Graphics.FromImage(oldBmp);
				g.DrawImage(bmp,0,0);
				g.Dispose();

				// Changen
				ItemStack st = stack[stack.Count - 1];
				this.bottom = st.Bottom;
				this.top = st.Top;
				this.topIndex = st.TopIndex;
				this.focusedItem = st.Items[st.focusedIndex];
				this.items = st.Items;
				GetMaxHeight();

				// Letzten Stackeintrag löschen
				stack.Remove(st);
			}
		}
		#endregion


		#region Scrolling
		/// <summary>
		/// Coasts at 90 percent velocity per step, truncated, so 20 becomes 18, 16, 14, 12, 10, 9
		/// and on down to 0. It then pulls an overscrolled list back in halving steps; a top of 40
		/// returns by 20, 10, 5, 2 and 1 pixels.
		/// </summary>
		private void Slide()
		{   
			// Ausgleiten
			this.sliding = true;
			while(this.sliding)
			{
				accell = (int)(accell * .9f);
				this.Scroll(accell);
				this.sliding = this.abs(accell) > 0;
				Application.DoEvents();
			}

			// Zurückfedern
			int dist;
			for(dist = top / 2; dist != 0 && top > 0; dist /= 2)
			{
				this.Scroll(-dist);
				Application.DoEvents();
			}
			// bottom changes only when DoEvents lets OnPaint run, so this loop sees the last drawn
			// frame.
			for(dist = (maxHeight - bottom) / 2; dist != 0 && bottom < maxHeight; dist /= 2)
			{
				this.Scroll(dist);
				Application.DoEvents();
			}
		}


		private int abs(int Value)
		{
			int ret = Value;
			if(ret < 0)
				ret = -ret;
			return ret;
		}


		/// <summary>
		/// Adds distY to top, then renormalises so topIndex is the first item on screen, skipping
		/// invisible items. With 50-pixel items, topIndex 0 and top -10, Scroll(-50) gives topIndex
		/// 1 and top -10. From there, Scroll(30) gives topIndex 0 and top -30.
		/// </summary>
		private void Scroll(int distY)
		{
			this.top += distY;
			if(distY < 0)	// Vorwärts scrollen
			{
				// Zu große Anzahl Pixel weglassen
				while(this.topIndex < this.items.Count - 1 && 
					this.top + this.items[this.topIndex].Height < 0)
				{
					this.top += this.items[this.topIndex].Height;
					this.topIndex += 1;
				
					while(this.items[this.topIndex].Visible == false && this.topIndex < this.items.Count - 1)
						this.topIndex += 1;
				}
			}
				// Rückwärts scrollen
			else
			{
				// ein zuweit vorgewandertes Element im Stack wieder abtragen
				while(this.topIndex > 0 && this.top > 0)
				{
					this.topIndex -= 1;

					while(this.items[this.topIndex].Visible == false && this.topIndex > 0 )
						this.topIndex -= 1;
					this.top -= this.items[this.topIndex].Height;
				}
			}
			this.Invalidate();
		}
		#endregion


		#region Itemstuff

		/// <summary>
		/// Item anklickern, das Click auslösen und eventuell changedEvent feuern
		/// </summary>
		/// <param name="X"></param>
		/// <param name="Y"></param>
		private void ItemClicked(int X, int Y)
		{
			// Gibt es was zu klickern?
			if (this.items.Count == 0)
				return;
			// Sums heights from top down until Y is reached, and a tap below the end selects the
			// last item. The point stays in control coordinates, matching the rectangles that
			// items store in Paint.
			int Index = this.topIndex;
			int max = this.top + this.items[Index].Height;
			

			while(max < Y)
			{
				if(Index < this.items.Count - 1 )
				{
					Index += 1;
					if(items[Index].Visible == true)
						max += this.items[Index].Height;
				}
				else
					break;
			}

			// Focused Item feurern
			this.focusedItem = this.items[Index];

			// Clickern
			this.focusedItem.Click(new Point(X,Y));

			//Ggf ChangedEvent feurern
			if(this.OnItemFocused != null)
				this.OnItemFocused(this.focusedItem);

			this.Invalidate();
		}
		#endregion


		public void ScrollInView(IItem Item)
		{
			// An item that is not in the current list, or none, scrolls to the top.
			this.topIndex = Math.Max(this.items.IndexOf(Item), 0);
			this.top = 0;
			this.accell = 0;
			this.Invalidate();
		}

	}
}
