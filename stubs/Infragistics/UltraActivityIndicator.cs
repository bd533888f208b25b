// Stand-in for Infragistics' UltraActivityIndicator (Infragistics.Win.UltraActivityIndicator),
// which can't be had here: a marquee ProgressBar that moves while AnimationEnabled is true.
using System.Windows.Forms;

namespace Infragistics.Win.UltraActivityIndicator
{
    public enum MarqueeAnimationStyle
    {
        SlideForward
    }

    public class UltraActivityIndicator : ProgressBar
    {
        private bool _animationEnabled;
        private int _animationSpeed = 100;

        public UltraActivityIndicator()
        {
            Style = ProgressBarStyle.Marquee;
            MarqueeAnimationSpeed = 0;
        }

        public bool AnimationEnabled
        {
            get { return _animationEnabled; }
            set
            {
                _animationEnabled = value;
                MarqueeAnimationSpeed = value ? _animationSpeed : 0;
            }
        }

        /// <summary>
        /// Milliseconds between animation steps.
        /// </summary>
        public int AnimationSpeed
        {
            get { return _animationSpeed; }
            set
            {
                _animationSpeed = value;
                if (_animationEnabled)
                    MarqueeAnimationSpeed = value;
            }
        }

        public MarqueeAnimationStyle MarqueeAnimationStyle { get; set; }
    }
}
