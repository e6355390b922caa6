/*
 * Plays an animated image from an application resource by converting each of its frames into a WPF
 * bitmap and cycling them on a timer. Setting Source stops any running animation, loads the pack
 * resource as a GDI+ Bitmap, sets the timer interval from the image's delay tag and fills _frames.
 * If IsAutoAnimate is true, it then sets IsAnimating, whose change callback registers with
 * TickWeakEventManager and starts the DispatcherTimer. Each tick reaches ReceiveWeakEvent, then
 * OnTick and AdvanceToNextFrame, which puts the next frame into the template's PART_AnimationHost
 * Image. Frames are shown only after OnApplyTemplate has found that host.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using System.Windows.Resources;
using Image = System.Windows.Controls.Image;

namespace braraVio.ePost;

/// <remarks>
/// support animations only from application resources, use source='pack://application:,,,/connect_transmit_data.gif'
/// </remarks>
[TemplatePart(Name = "PART_AnimationHost", Type = typeof(Image))]
public class AnimatedImage : Control, INotifyPropertyChanged, IWeakEventListener
{
    #region Properties

    /// <summary>
    /// Defaults to true and is read only inside OnSourcePropertyChanged, so changing it later
    /// neither starts nor stops an animation already set up.
    /// </summary>
    public static readonly DependencyProperty IsAutoAnimateProperty;

    /// <summary>
    /// Frames are loaded only when the value's ToString() parses as a pack URI; setting null stops
    /// the animation but leaves the old frames in _frames.
    /// </summary>
    public static readonly DependencyProperty SourceProperty;

    /// <summary>
    /// Defaults to false; its change callback starts or stops the timer, and assigning the value it
    /// already holds does nothing.
    /// </summary>
    public static readonly DependencyProperty IsAnimatingProperty;

    /// <summary>
    /// Holds the decoded frames in frame order. SetFrames clears and refills it for each new
    /// source.
    /// </summary>
    private readonly List<AnimationFrame> _frames;
    private readonly DispatcherTimer _timer;
    /// <summary>
    /// Stays null until OnApplyTemplate runs; AdvanceToNextFrame checks _isTemplateApplied before
    /// writing to it.
    /// </summary>
    private Image _animationHost;
    private bool _isTemplateApplied;
    /// <summary>
    /// Index of the next frame to show, and it is not reset when the source changes. For example,
    /// if it stands at 7 and a 4-frame source is loaded, the next tick sees 7 &gt;= 4 and starts at
    /// 0.
    /// </summary>
    private int _currentFrame;

    #endregion

    private sealed class AnimationFrame
    {
        public int Index { get; set; }
        public ImageSource BitmapImage { get; set; }
    }

    static AnimatedImage()
    {
        // The static constructor tells the framework that it should use our style for the AnimatedImage, 
        // even when control is defined in another assembly
        IsAutoAnimateProperty =
            DependencyProperty.Register("IsAutoAnimate", typeof(bool), typeof(AnimatedImage),
                                        new UIPropertyMetadata(true));
        // Each source change goes through OnSourcePropertyChanged, which rebuilds the frames and
        // may start the animation.
        SourceProperty = DependencyProperty.Register("Source", typeof(ImageSource), typeof(AnimatedImage),
                                                     new UIPropertyMetadata(null, OnSourcePropertyChanged));

        IsAnimatingProperty = DependencyProperty.Register("IsAnimating", typeof(bool), typeof(AnimatedImage),
                                                          new UIPropertyMetadata(false, OnIsAnimatingPropertyChanged)
                                                         );

        DefaultStyleKeyProperty.OverrideMetadata(typeof(AnimatedImage),
                                                 new FrameworkPropertyMetadata(typeof(AnimatedImage)));
    }

    #region Overrides

    public override void OnApplyTemplate()
    {
        // Until this runs, _isTemplateApplied stays false and every tick is ignored, so no frame
        // is rendered before the template exists.
        _animationHost = (Image)Template.FindName("PART_AnimationHost", this);
        base.OnApplyTemplate();
        _isTemplateApplied = true;
    }

    #endregion

    /// <summary>
    /// Initializes a new instance of the <see cref="AnimatedImage"/> class.
    /// </summary>
    public AnimatedImage()
    {
        // No Tick handler is attached here; ticks reach the control only through
        // TickWeakEventManager once Animate runs. The interval keeps its default until SetInterval
        // sets it.
        _timer = new DispatcherTimer(DispatcherPriority.Normal);
        _currentFrame = 0;
        _frames = new List<AnimationFrame>();
    }

    #region Triggers

    /// <summary>
    /// Called on timer tick.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private void OnTick(object sender, EventArgs e)
    {
        AdvanceToNextFrame();
    }

    /// <summary>
    /// Renders the next frame.
    /// </summary>
    private void AdvanceToNextFrame()
    {
        // do not advance if it's windows form designer hosting and application state is around design-time
        if ((_frames.Count < 1) || Designer.IsInDesignMode(this) || (_isTemplateApplied == false))
        {
            return;
        }
        // Wraps the index before reading. With 3 frames, ticks show 0, 1 and 2; the next tick
        // finds 3 >= 3 and shows frame 0 again.
        if (_currentFrame >= _frames.Count)
        {
            _currentFrame = 0;
        }
        var frame = _frames[_currentFrame++];
        _animationHost.Source = frame.BitmapImage;
    }

    #endregion

    #region Setters

    public ImageSource Source
    {
        get { return (ImageSource)GetValue(SourceProperty); }
        set { SetValue(SourceProperty, value); }
    }

    public bool IsAutoAnimate
    {
        get { return (bool)GetValue(IsAutoAnimateProperty); }
        set { SetValue(IsAutoAnimateProperty, value); }
    }

    private static void OnSourcePropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
        AnimatedImage item = sender as AnimatedImage;
        if (item == null)
        {
            return;
        }
        // Stops the timer first so no tick can read _frames while SetSource clears and rebuilds
        // it.
        item.IsAnimating = false;

        // For a null source or in design mode, the animation stays stopped and the earlier frames
        // remain.
        if (e.NewValue == null || Designer.IsInDesignMode(item))
        {
            return;
        }
        item.SetSource((ImageSource)e.NewValue);

        if (item.IsAutoAnimate)
        {
            // Because IsAnimating was set to false above, setting it to true here is a real
            // change, so the timer is restarted for the new frames.
            item.IsAnimating = true;
        }
    }

    private void Animate()
    {
        // The listener is registered before Start so that the first tick is already delivered.
        TickWeakEventManager.AddHandler(_timer, this);
        _timer.Start();
    }

    private void StopAnimate()
    {
        TickWeakEventManager.RemoveHandler(_timer, this);
        _timer.Stop();
    }

    public bool IsAnimating
    {
        get { return (bool)GetValue(IsAnimatingProperty); }
        set { SetValue(IsAnimatingProperty, value); }
    }


    /// <summary>
    /// Called when property IsAnimating changed.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private static void OnIsAnimatingPropertyChanged(object sender, DependencyPropertyChangedEventArgs e)
    {
        AnimatedImage item = sender as AnimatedImage;
        if (item == null)
        {
            return;
        }

        var newAnimationState = (bool)e.NewValue;
        var oldAnimationState = (bool)e.OldValue;

        if (newAnimationState == oldAnimationState)
        {
            return;
        }

        if (newAnimationState)
        {
            item.Animate();
        }
        else
        {
            item.StopAnimate();
        }
    }

    /// <summary>
    /// Called when new frame arrived.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    public void OnFrameChanged(object sender, EventArgs e)
    {
        // BeginInvoke queues InvalidateVisual on the control's dispatcher, so this handler can be
        // called from another thread.
        Dispatcher.BeginInvoke(new Action(InvalidateVisual));
    }

    /// <summary>
    /// Set interval according to image format.
    /// </summary>
    /// <param name="image"></param>
    private void SetInterval(Bitmap image)
    {
        // Takes the first four bytes of this tag as an Int32 and uses that number times 10 ms as
        // the interval for every frame. For example, a value of 8 gives 80 ms between frames.
        byte[] pv = image.GetPropertyItem(0x5100).Value;
        int d = BitConverter.ToInt32(pv, 0);
        _timer.Interval = TimeSpan.FromMilliseconds((d * 10));
    }

    /// <summary>
    /// Fill up frames into the FrameContainer from a bitmap source
    /// </summary>
    /// <param name="bitmap">Bitmap with image data</param>
    /// <param name="dim">Frame dimension</param>
    /// <param name="count">Numbers of frames</param>
    private void SetFrames(Bitmap bitmap, FrameDimension dim, int count)
    {
        _frames.Clear();

        for (var index = 0; index < count; index++)
        {
            // Each frame gets its own stream, which the BitmapImage keeps as its StreamSource, so
            // the stream is not closed here.
            var memoryStream = new MemoryStream();
            // Selects the frame that the following Save call encodes.
            bitmap.SelectActiveFrame(dim, index);

            // Save to MemoryStream
            // Memory stream is not closed yet !!!
            bitmap.Save(memoryStream, ImageFormat.Png);

            var bitmapImage = new BitmapImage();
            bitmapImage.BeginInit();
            bitmapImage.StreamSource = memoryStream;
            bitmapImage.EndInit();

            _frames.Add(new AnimationFrame() { Index = index, BitmapImage = bitmapImage });
        }
    }

    /// <param name="source"></param>
    /// <exception cref="NotSupportedException"></exception>
    /// <remarks>
    /// Formatted for application resources, use source='pack://application:,,,/connect_transmit_data.gif'
    /// </remarks>
    private void SetSource(ImageSource source)
    {
        StreamResourceInfo sri = null;
        // Only pack URIs are loaded. Any other scheme writes a debug line and returns without
        // changing _frames, so frames from an earlier source stay in place.
        Uri uri = new Uri(source.ToString());
        if (uri.Scheme == "pack")
        {
            sri = Application.GetResourceStream(uri);
        }
        else
        {
            Debug.WriteLine("Source format not supported");
            return;
        }

        var image = new Bitmap(sri.Stream);

        if (image.FrameDimensionsList.Length < 1)
        {
            throw new NotSupportedException("Image cannot be animated, format not supported.");
        }

        // Only the first frame dimension that the image lists is used to count and select frames.
        var dim = new FrameDimension(image.FrameDimensionsList[0]);

        int count = image.GetFrameCount(dim);

        SetInterval(image);
        SetFrames(image, dim, count);
        // The Bitmap can be disposed here because every frame has already been copied into its own
        // PNG stream.
        image.Dispose();
    }

    #endregion

    #region INotifyPropertyChanged

    public event PropertyChangedEventHandler PropertyChanged;

    private void NotifyPropertyChanged(string propertyName)
    {
        // Copying the delegate to a local means that an unsubscribe between the null check and the
        // call cannot leave a null to invoke.
        var pc = PropertyChanged;
        if (pc == null)
        {
            return;
        }
        pc(this, new PropertyChangedEventArgs(propertyName));
    }

    #endregion

    #region IWeakEventListener Members

    /// <summary>
    /// TickWeakEventManager.DeliverEvent calls this on each timer tick; returning true reports that
    /// the event was handled.
    /// </summary>
    public bool ReceiveWeakEvent(Type managerType, object sender, EventArgs e)
    {
        OnTick(sender, e);
        return true;
    }

    #endregion
}
