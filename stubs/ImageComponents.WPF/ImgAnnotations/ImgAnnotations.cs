// Stand-in for ImageComponents.WPF.ImgAnnotations (commercial, not served): the annotation layer of
// an ImgEdit with the stamp annotation that 033 burns into demo pages; a plain WPF control that
// compiles and keeps the stamps it is given.
using System.Collections.Generic;
using System.Windows.Controls;
using ImageComponents.WPF.Imaging.Annotations.Objects;

namespace ImageComponents.WPF.Imaging.Annotations.Objects
{
    public class ICStampAnnotation
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public string Text { get; set; }
        public double TextAngle { get; set; }
        public System.Windows.Media.Color TextColor { get; set; }
        public ICFont TextFont { get; } = new ICFont();
    }

    public class ICFont
    {
        public double FontSize { get; set; }
        public bool IsBold { get; set; }
    }
}

namespace ImageComponents.WPF.Imaging
{
    public class ImgAnnotations : Control
    {
        public ImgEdit ImgEditComponent { get; set; }
        public List<ICStampAnnotation> Stamps { get; } = new List<ICStampAnnotation>();

        public void AddStamp(ICStampAnnotation stamp) => Stamps.Add(stamp);

        // Burning draws the stamps into the page's image, which needs the vendor's engine.
        public void BurnAnnotations(int page) => throw new System.NotSupportedException("ImageComponents.WPF is not part of this build.");
    }
}
