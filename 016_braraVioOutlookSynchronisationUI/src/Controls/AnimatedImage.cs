/*
 * Plays a multi-frame image, such as an animated GIF, inside a templated WPF control. It splits
 * the image into PNG frames and swaps them into a template Image on a timer. Setting Source stops
 * any running animation, then reloads the frames and the frame delay through System.Drawing from a
 * pack resource stream. It restarts the animation if IsAutoAnimate is true. IsAnimating drives the
 * timer: turning it on registers the control for the timer's ticks through TickWeakEventManager
 * and starts the timer, and each tick ends in AdvanceToNextFrame. Frames only appear after
 * OnApplyTemplate has found the host Image.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Resources;
using System.Windows.Threading;
using braraVio.Outlook.Synchronisation.Common.Exceptions;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Components;
using System.Runtime.CompilerServices;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Controls
{
  /// <summary>
  /// The control template must supply an Image named PART_AnimationHost; each frame is assigned to
  /// that Image's Source.
  /// </summary>
  [TemplatePart(Name = "PART_AnimationHost", Type = typeof(System.Windows.Controls.Image))]
  public class AnimatedImage
    : Control, INotifyPropertyChanged, IWeakEventListener
  {
    #region Properties

    /// <summary>
    /// Set once OnApplyTemplate has run; until then _animationHost is unset and AdvanceToNextFrame
    /// ignores ticks.
    /// </summary>
    private bool _isTemplateApplied;
    /// <summary>
    /// Index of the next frame to show; it wraps back to 0 when it reaches the frame count.
    /// </summary>
    private int _currentFrame;
    /// <summary>
    /// Created once per control and reused across Source changes; SetInterval rewrites its Interval
    /// for each new image.
    /// </summary>
    private readonly DispatcherTimer _timer;
    private System.Windows.Controls.Image _animationHost;
    private readonly List<AnimationFrame> _frames;

    #endregion Properties

    #region Events

    public event PropertyChangedEventHandler PropertyChanged;

    #endregion Events

    #region Create

    static AnimatedImage()
    {
      // Points the default style key at this type so the control picks up its theme style and
      // template.
      DefaultStyleKeyProperty.OverrideMetadata(typeof(AnimatedImage),
                                               new FrameworkPropertyMetadata(typeof(AnimatedImage)));
    }

    public AnimatedImage()
    {
      _timer = new DispatcherTimer(DispatcherPriority.Normal);
      _currentFrame = 0;
      _frames = new List<AnimationFrame>();
    }

    #endregion Create

    #region Attributes

    public static readonly DependencyProperty IsAutoAnimateProperty =
      DependencyProperty.Register("IsAutoAnimate", typeof(bool), typeof(AnimatedImage), new UIPropertyMetadata(true));

    public static readonly DependencyProperty SourceProperty =
      DependencyProperty.Register("Source", typeof(ImageSource), typeof(AnimatedImage), new UIPropertyMetadata(null, OnSourcePropertyChanged));

    public static readonly DependencyProperty IsAnimatingProperty =
      DependencyProperty.Register("IsAnimating", typeof(bool), typeof(AnimatedImage), new UIPropertyMetadata(false, OnIsAnimatingPropertyChanged));

    public ImageSource Source
    {
      get => (ImageSource)GetValue(SourceProperty);
      set => SetValue(SourceProperty, value);
    }

    public bool IsAutoAnimate
    {
      get => (bool)GetValue(IsAutoAnimateProperty);
      set => SetValue(IsAutoAnimateProperty, value);
    }

    public bool IsAnimating
    {
      get => (bool)GetValue(IsAnimatingProperty);

      set => SetValue(IsAnimatingProperty, value);
    }

    #endregion Attributes

    #region Nested Class AnimationFrame

    private sealed class AnimationFrame
    {
      public int Index { set; get; }

      public ImageSource BitmapImage { set; get; }
    }

    #endregion Nested Class AnimationFrame

    #region Methods & Event Handlers

    public override void OnApplyTemplate()
    {
      // The cast is direct, so a PART_AnimationHost that is not an Image throws here, while a
      // template without the part leaves _animationHost null.
      _animationHost = (System.Windows.Controls.Image)Template.FindName("PART_AnimationHost", this);

      base.OnApplyTemplate();

      _isTemplateApplied = true;
    }

    public void OnFrameChanged
      (object sender,
       EventArgs e)
    {
      // Queues the redraw on the control's dispatcher instead of running it inline, so callers off
      // the UI thread can use this handler.
      Dispatcher.BeginInvoke(new Action(InvalidateVisual));
    }

    /// <summary>
    /// Receives the timer ticks registered in Animate and forwards each one to OnTick; returning
    /// true reports the event as handled.
    /// </summary>
    public bool ReceiveWeakEvent
      (Type managerType,
       object sender,
       EventArgs e)
    {
      OnTick(sender, e);

      return true;
    }

    #endregion Methods & Event Handlers

    private void OnTick
      (object sender,
       EventArgs e)
    {
      AdvanceToNextFrame();
    }

    private void AdvanceToNextFrame()
    {
      // Ticks are ignored when there are no frames, in the designer, or before the template has
      // been applied.
      if (_frames.Count < 1 || Components.Designer.IsInDesignMode(this) || !_isTemplateApplied)
      {
        return;
      }

      if (_currentFrame >= _frames.Count)
      {
        _currentFrame = 0;
      }

      // The post-increment shows the current frame and moves the index on; with 3 frames the shown
      // indices run 0, 1, 2, 0, 1, and so on.
      var currentFrame = _frames[_currentFrame++];
      _animationHost.Source = currentFrame.BitmapImage;
    }

    #region Animation

    private static void OnSourcePropertyChanged
      (object sender,
       DependencyPropertyChangedEventArgs e)
    {
      if (!(sender is AnimatedImage animatedImg))
      {
        return;
      }

      // Stops any running animation before the frames are replaced; if IsAnimating was already
      // false, the change callback returns early.
      animatedImg.IsAnimating = false;

      // A null source or design mode leaves the control stopped, with its previous frames still in
      // the list.
      if (e.NewValue == null || Components.Designer.IsInDesignMode(animatedImg))
      {
        return;
      }

      animatedImg.SetSource((ImageSource)e.NewValue);

      // Setting the property back to true after the forced false above is what restarts the timer
      // through OnIsAnimatingPropertyChanged.
      if (animatedImg.IsAutoAnimate)
      {
        animatedImg.IsAnimating = true;
      }
    }

    private void Animate()
    {
      // Registers this control for the timer's ticks, which then arrive through ReceiveWeakEvent.
      TickWeakEventManager.AddHandler(_timer, this);

      _timer.Start();
    }

    private void StopAnimate()
    {
      TickWeakEventManager.RemoveHandler(_timer, this);

      _timer.Stop();
    }

    private static void OnIsAnimatingPropertyChanged
      (object sender,
       DependencyPropertyChangedEventArgs e)
    {
      if (!(sender is AnimatedImage animatedImg))
      {
        return;
      }

      var newValue = (bool)e.NewValue;
      var oldValue = (bool)e.OldValue;

      // Changes to the same value are ignored, so Animate and StopAnimate are not run twice for
      // one state.
      if (newValue == oldValue)
      {
        return;
      }

      if (newValue)
      {
        animatedImg.Animate();
      }
      else
      {
        animatedImg.StopAnimate();
      }
    }

    private void SetInterval
      (Bitmap image)
    {
      // Reads property item 0x5100 and takes its first four bytes as an Int32 counted in tens of
      // milliseconds, so a stored 5 gives 50 ms. Only this first value is used, so all frames
      // share one delay.
      var propertyItems = image.GetPropertyItem(0x5100);
      var interval = BitConverter.ToInt32(propertyItems.Value, 0);
      _timer.Interval = TimeSpan.FromMilliseconds(interval * 10);
    }

    private void SetFrames
      (Bitmap bitmap,
       FrameDimension dim,
       int count)
    {
      // Old frames are dropped, so a new Source replaces the frame list rather than adding to it.
      _frames.Clear();
      for (var frameIndex = 0; frameIndex < count; frameIndex++)
      {
        // Each frame is selected on the shared Bitmap, re-encoded as PNG into its own MemoryStream
        // and loaded into a WPF BitmapImage.
        var memoryStream = new MemoryStream();
        bitmap.SelectActiveFrame(dim, frameIndex);
        bitmap.Save(memoryStream, ImageFormat.Png);

        var newFrame = new BitmapImage();

        newFrame.BeginInit();
        newFrame.StreamSource = memoryStream;
        newFrame.EndInit();

        _frames.Add(new AnimationFrame
        {
          Index = frameIndex,
          BitmapImage = newFrame
        });
      }
    }

    private void SetSource
      (ImageSource source)
    {
      StreamResourceInfo resourceInfo = null;

      // The source's string form is parsed as a URI; only pack URIs are loaded, and any other
      // scheme leaves the existing frames and interval untouched.
      var uri = new Uri(source.ToString());
      if (uri.Scheme == "pack")
      {
        resourceInfo = Application.GetResourceStream(uri);
      }
      else
      {
        return;
      }

      var bitmap = new Bitmap(resourceInfo.Stream);
      var domensions = bitmap.FrameDimensionsList;

      // Only an image with no frame dimensions is rejected; a single-frame image passes and cycles
      // through its one frame.
      if (domensions.Length < 1)
      {
        throw new NotSupportedException("Image cannot be animated, format not supported.");
      }

      // Only the first frame dimension is used to select and count frames.
      var frameDim = new FrameDimension(domensions[0]);
      var count = bitmap.GetFrameCount(frameDim);

      SetInterval(bitmap);

      SetFrames(bitmap, frameDim, count);

      // The Bitmap is released after every frame has been copied out into its own stream.
      bitmap.Dispose();
    }

    #endregion Animation

    private void NotifyPropertyChanged
      (string propertyName)
    {
      PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }
  }
}
