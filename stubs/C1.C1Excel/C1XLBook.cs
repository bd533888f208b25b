// Stand-in for ComponentOne's C1.C1Excel (C1XLBook, XLSheetCollection), which can't be had here:
// Save writes the book as an Excel 97-2003 .xls file through NPOI (HSSF).
using System;
using System.Collections.Generic;
using System.IO;
using NPOI.HPSF;
using NPOI.HSSF.UserModel;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;

namespace C1.C1Excel
{
    public class C1XLBook
    {
        private readonly XLSheetCollection _sheets = new XLSheetCollection();

        public string Author { get; set; }

        public XLSheetCollection Sheets
        {
            get { return _sheets; }
        }

        /// <summary>
        /// Writes every sheet, in collection order, to fileName (created or overwritten).
        /// </summary>
        public void Save(string fileName)
        {
            HSSFWorkbook workbook = new HSSFWorkbook();
            workbook.CreateInformationProperties();
            workbook.SummaryInformation.Author = Author;
            Dictionary<string, ICellStyle> styles = new Dictionary<string, ICellStyle>();

            foreach (XLSheet xlSheet in _sheets)
            {
                ISheet sheet = workbook.CreateSheet(xlSheet.Name);
                for (int col = 0; col < xlSheet.ColumnList.Count; col++)
                {
                    XLColumn column = xlSheet.ColumnList[col];
                    if (column.Width >= 0)
                    {
                        // twips -> pixels (96 dpi) -> 1/256 of a character width (about 7 pixels)
                        sheet.SetColumnWidth(col, Math.Min(255 * 256, column.Width / 15 * 256 / 7));
                    }
                    if (column.Style != null)
                    {
                        sheet.SetDefaultColumnStyle(col, GetStyle(workbook, styles, column.Style));
                    }
                }

                foreach (KeyValuePair<int, SortedDictionary<int, XLCell>> xlRow in xlSheet.Rows)
                {
                    IRow row = sheet.CreateRow(xlRow.Key);
                    foreach (KeyValuePair<int, XLCell> xlCell in xlRow.Value)
                    {
                        ICell cell = row.CreateCell(xlCell.Key);
                        object value = xlCell.Value.Value;
                        if (value is double)
                        {
                            cell.SetCellValue((double)value);
                        }
                        else if (value is DateTime)
                        {
                            cell.SetCellValue((DateTime)value);
                        }
                        else if (value != null)
                        {
                            cell.SetCellValue(value.ToString());
                        }
                        if (xlCell.Value.Style != null)
                        {
                            cell.CellStyle = GetStyle(workbook, styles, xlCell.Value.Style);
                        }
                    }
                }
            }

            using (FileStream stream = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            {
                workbook.Write(stream);
            }
        }

        private static ICellStyle GetStyle(HSSFWorkbook workbook, Dictionary<string, ICellStyle> styles, XLStyle xlStyle)
        {
            ICellStyle style;
            if (styles.TryGetValue(xlStyle.Key, out style))
            {
                return style;
            }

            style = workbook.CreateCellStyle();
            style.BorderRight = ToBorder(xlStyle.BorderRight);
            style.BorderBottom = ToBorder(xlStyle.BorderBottom);
            // Only centred alignment is carried over; any other horizontal or vertical alignment
            // falls back to the cell default in this stub, unlike C1Excel, which writes each
            // alignment it is given.
            if (xlStyle.AlignHorz == XLAlignHorzEnum.Center)
            {
                style.Alignment = HorizontalAlignment.Center;
            }
            if (xlStyle.AlignVert == XLAlignVertEnum.Center)
            {
                style.VerticalAlignment = VerticalAlignment.Center;
            }
            if (!string.IsNullOrEmpty(xlStyle.Format))
            {
                style.DataFormat = workbook.CreateDataFormat().GetFormat(xlStyle.Format);
            }
            if (xlStyle.BackColor.A != 0)
            {
                HSSFColor color = workbook.GetCustomPalette().FindSimilarColor(xlStyle.BackColor.R, xlStyle.BackColor.G, xlStyle.BackColor.B);
                style.FillForegroundColor = color.Indexed;
                style.FillPattern = FillPattern.SolidForeground;
            }
            if (xlStyle.Font != null)
            {
                // The font keeps only its name, size and bold flag here; italic, underline and the
                // like are dropped, while C1Excel writes them too.
                IFont font = workbook.CreateFont();
                font.FontName = xlStyle.Font.Name;
                font.FontHeightInPoints = xlStyle.Font.SizeInPoints;
                font.IsBold = xlStyle.Font.Bold;
                style.SetFont(font);
            }
            // Excel keeps 91..180 as 1..90 degrees clockwise; NPOI takes -90..90.
            style.Rotation = (short)(xlStyle.Rotation > 90 ? 90 - xlStyle.Rotation : xlStyle.Rotation);

            styles.Add(xlStyle.Key, style);
            return style;
        }

        private static BorderStyle ToBorder(XLLineStyleEnum line)
        {
            // Only Thin and Double borders come through; every other line style is written as no
            // border in this stub, where C1Excel writes each of its line styles.
            switch (line)
            {
                case XLLineStyleEnum.Thin:
                    return BorderStyle.Thin;
                case XLLineStyleEnum.Double:
                    return BorderStyle.Double;
            }
            return BorderStyle.None;
        }
    }

    public class XLSheetCollection : List<XLSheet>
    {
        /// <summary>
        /// Adds a new empty sheet named name at the end and returns it.
        /// </summary>
        public XLSheet Add(string name)
        {
            XLSheet sheet = new XLSheet(name);
            Add(sheet);
            return sheet;
        }
    }
}
