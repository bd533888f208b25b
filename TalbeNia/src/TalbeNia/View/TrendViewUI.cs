using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

using TalbeNia.Shared;

namespace TalbeNia.View
{
    /// <summary>
    /// A trend chart: one line per gadget entity, value over time, drawn in the entity's colour
    /// from ColorContainer (item n in colour n, the keys still waiting for their entity after the
    /// entities). Each value is kept as it arrives, and the time axis ends at the present time, so
    /// the lines move left as time passes.
    /// </summary>
    public class TrendViewUI : Control, ITrendView
    {
        private struct Sample
        {
            public DateTime Time;
            public double Value;
        }

        private const int AxisWidth = 60;
        private const int Gap = 10;

        private NotificationCollection<GadgetEntity> _gadgetEntities = new NotificationCollection<GadgetEntity>();
        private NotificationCollection<DisplayKEY> _keysOfNotGeneratedGadgetEntity = new NotificationCollection<DisplayKEY>();

        /// <summary>
        /// The values of each item by its key, oldest first; kept while the key waits for a new
        /// entity.
        /// </summary>
        private Dictionary<DisplayKEY, List<Sample>> _samples = new Dictionary<DisplayKEY, List<Sample>>();

        /// <summary>
        /// NaN, NaN: the value axis follows the values shown.
        /// </summary>
        private double _minValue = Double.NaN;
        private double _maxValue = Double.NaN;

        /// <summary>
        /// The width of the time axis in seconds; 0 shows everything since the first value.
        /// </summary>
        private int _timeLength = 60;

        private Timer _timer = new Timer();

        public TrendViewUI()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
            BackColor = Color.White;
            _gadgetEntities.ItemChanged += new EventHandler<NotificationCollectionItemChangedEventArgs<GadgetEntity>>(GadgetEntities_ItemChanged);

            // Moves the time axis on while no value arrives.
            _timer.Interval = 1000;
            _timer.Tick += (sender, e) =>
            {
                // An entity whose row went with a closed link (DisplayService.ResetDataField) gets
                // no more values: its key waits for the entity the next link makes.
                foreach (GadgetEntity entity in _gadgetEntities.Where(g => g.ReferenceRow != null && g.ReferenceRow.RowState == DataRowState.Detached).ToList())
                {
                    _keysOfNotGeneratedGadgetEntity.Add(entity.ProtocolID);
                    _gadgetEntities.Remove(entity);
                }
                Invalidate();
            };
            _timer.Start();
        }

        /// <summary>
        /// The width a new trend pane takes; four fit beside each other.
        /// </summary>
        protected override Size DefaultSize
        {
            get { return new Size(250, 300); }
        }

        public int Number { get; set; }

        public int ItemCount
        {
            get { return _gadgetEntities.Count; }
        }

        public NotificationCollection<GadgetEntity> GadgetEntities
        {
            get { return _gadgetEntities; }
        }

        public NotificationCollection<DisplayKEY> KeysOfNotGeneratedGadgetEntity
        {
            get { return _keysOfNotGeneratedGadgetEntity; }
        }

        public void Zoom(double minValue, double maxValue)
        {
            _minValue = minValue;
            _maxValue = maxValue;
            Invalidate();
        }

        public void SetTimeLength(int second)
        {
            _timeLength = second;
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                _timer.Dispose();
            }
            base.Dispose(disposing);
        }

        private void GadgetEntities_ItemChanged(object sender, NotificationCollectionItemChangedEventArgs<GadgetEntity> e)
        {
            GadgetEntity entity = e.ChangedItem;
            switch (e.ChangeType)
            {
                case ChangeType.Added:
                    entity.ValueChanged -= new EventHandler<GagetEntityEventArgs>(Entity_ValueChanged);
                    entity.ValueChanged += new EventHandler<GagetEntityEventArgs>(Entity_ValueChanged);
                    if (!_samples.ContainsKey(entity.ProtocolID)) _samples.Add(entity.ProtocolID, new List<Sample>());
                    AddSample(entity);
                    break;
                case ChangeType.Removed:
                    if (_gadgetEntities.Contains(entity)) break;
                    entity.ValueChanged -= new EventHandler<GagetEntityEventArgs>(Entity_ValueChanged);
                    if (!_keysOfNotGeneratedGadgetEntity.Contains(entity.ProtocolID)) _samples.Remove(entity.ProtocolID);
                    break;
            }
            Invalidate();
        }

        private void Entity_ValueChanged(object sender, GagetEntityEventArgs e)
        {
            AddSample(e.Value);
            Invalidate();
        }

        /// <summary>
        /// Keeps the entity's present value if it is a number; on and off count as 1 and 0.
        /// </summary>
        private void AddSample(GadgetEntity entity)
        {
            // Lamps and switches hold an image; their data is the on/off value.
            object value = entity.Value is Image ? entity.HoldingDataEntity.Data : entity.Value;
            double number;
            if (value is bool)
                number = (bool)value ? 1 : 0;
            else if (value == null || !Double.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                return;

            Sample sample;
            sample.Time = entity.UpdateTimeStamp == DateTime.MinValue ? DateTime.Now : entity.UpdateTimeStamp;
            sample.Value = number;
            _samples[entity.ProtocolID].Add(sample);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;

            // The items: the entities, then the keys waiting for theirs.
            List<DisplayKEY> keys = _gadgetEntities.Select(entity => entity.ProtocolID).Concat(_keysOfNotGeneratedGadgetEntity).ToList();

            // The legend: one line per item, in its colour, with its present value.
            int legendTop = Gap;
            for (int i = 0; i < keys.Count; i++)
            {
                using (SolidBrush brush = new SolidBrush(ColorContainer.GetColor(i, false)))
                {
                    g.FillRectangle(brush, AxisWidth, legendTop + 2, 10, 10);
                }
                string text = i < _gadgetEntities.Count ? _gadgetEntities[i].FullName + " : " + _gadgetEntities[i].ToString() : keys[i].ToString();
                g.DrawString(text, Font, i < _gadgetEntities.Count ? Brushes.Black : Brushes.Gray, AxisWidth + 14, legendTop);
                legendTop += Font.Height;
            }

            Rectangle plot = new Rectangle(AxisWidth, legendTop + Gap, Width - AxisWidth - Gap, Height - legendTop - 2 * Gap - Font.Height);
            if (plot.Width <= 0 || plot.Height <= 0) return;

            DateTime end = DateTime.Now;
            DateTime start = end.AddSeconds(-(_timeLength > 0 ? _timeLength : 60));
            double low = Double.MaxValue;
            double high = Double.MinValue;
            foreach (List<Sample> samples in _samples.Values)
            {
                if (_timeLength == 0 && samples.Count > 0 && samples[0].Time < start) start = samples[0].Time;
            }
            foreach (List<Sample> samples in _samples.Values)
            {
                foreach (Sample sample in samples)
                {
                    if (sample.Time < start) continue;
                    low = Math.Min(low, sample.Value);
                    high = Math.Max(high, sample.Value);
                }
            }
            if (_maxValue > _minValue)
            {
                low = _minValue;
                high = _maxValue;
            }
            else if (low > high)
            {
                low = 0;
                high = 1;
            }
            else
            {
                // A little room above and below the values; a flat line sits in the middle.
                double pad = high > low ? (high - low) * 0.05 : 1;
                low -= pad;
                high += pad;
            }
            double seconds = (end - start).TotalSeconds;

            // The grid: five steps on each axis, labelled; a time label that would overlap the
            // one before is left out.
            float labelEnd = 0;
            using (Pen gridPen = new Pen(Color.LightGray))
            {
                for (int step = 0; step <= 5; step++)
                {
                    float y = plot.Bottom - plot.Height * step / 5f;
                    g.DrawLine(gridPen, plot.Left, y, plot.Right, y);
                    string label = (low + (high - low) * step / 5).ToString("0.##");
                    g.DrawString(label, Font, Brushes.Black, plot.Left - g.MeasureString(label, Font).Width - 2, y - Font.Height / 2);

                    float x = plot.Left + plot.Width * step / 5f;
                    g.DrawLine(gridPen, x, plot.Top, x, plot.Bottom);
                    label = start.AddSeconds(seconds * step / 5).ToString("HH:mm:ss");
                    float labelWidth = g.MeasureString(label, Font).Width;
                    float labelLeft = Math.Min(x - labelWidth / 2, plot.Right - labelWidth);
                    if (labelLeft < labelEnd) continue;
                    g.DrawString(label, Font, Brushes.Black, labelLeft, plot.Bottom + 2);
                    labelEnd = labelLeft + labelWidth + 4;
                }
            }
            g.DrawRectangle(Pens.Gray, plot);

            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.SetClip(plot);
            for (int i = 0; i < keys.Count; i++)
            {
                List<Sample> samples;
                if (!_samples.TryGetValue(keys[i], out samples)) continue;

                // One point per pixel column at most; the value before the axis starts leads in.
                List<PointF> points = new List<PointF>();
                for (int s = 0; s < samples.Count; s++)
                {
                    if (s + 1 < samples.Count && samples[s + 1].Time <= start) continue;
                    float x = plot.Left + (float)((samples[s].Time - start).TotalSeconds / seconds * plot.Width);
                    float y = plot.Bottom - (float)((samples[s].Value - low) / (high - low) * plot.Height);
                    if (points.Count > 0 && (int)points[points.Count - 1].X == (int)x)
                        points[points.Count - 1] = new PointF(x, y);
                    else
                        points.Add(new PointF(x, y));
                }

                using (Pen pen = new Pen(ColorContainer.GetColor(i, false), 2))
                {
                    if (points.Count > 1)
                        g.DrawLines(pen, points.ToArray());
                    else if (points.Count == 1)
                        g.DrawEllipse(pen, points[0].X - 2, points[0].Y - 2, 4, 4);
                }
            }
            g.ResetClip();
        }
    }
}
