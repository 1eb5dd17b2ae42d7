/*
 * Copies setting values from a reference file into a target file and records the result of each
 * copy in a ConversionReport. Setting groups are matched by their Column number, and settings
 * within a matched column are matched by Row. Convert walks both files' setting trees into
 * ColumnsPair objects keyed by column. For every column present in both files, it gathers the
 * cells of each side into CellsPair objects keyed by row and has each pair convert itself. The
 * currentSource field is the state shared by the walks: each *FromSource wrapper sets it before
 * walking and resets it to None afterwards, and AddColumn and AddCell read it to decide which side
 * of a pair to fill. ReferenceFile and TargetFile are read by Convert, so they need to be set
 * before calling it.
 */
namespace Studio.Data.Driver.Courier
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Runtime.ExceptionServices;
    using System.Runtime.InteropServices;
    using Studio.Data.Driver.File;

    public class ACourierFileConverter : AFileProgressed
    {
        /// <summary>
        /// Tells AddColumn and AddCell whether to fill the reference or the target side of a pair.
        /// It holds None outside a walk.
        /// </summary>
        private Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource currentSource;
        private Studio.Data.Driver.Courier.ACourierFile referenceFile;
        private Studio.Data.Driver.Courier.ACourierFile targetFile;
        /// <summary>
        /// Column pairs keyed by the group's Column value. Convert rebuilds this on every call.
        /// </summary>
        private Dictionary<int, ColumnsPair> columns;
        /// <summary>
        /// Row-keyed cell pairs for the column being converted. Convert replaces this for each
        /// complete column, so rows from one column never mix with another.
        /// </summary>
        private Dictionary<int, CellsPair> currentColumnCells;
        /// <summary>
        /// Created fresh at the start of each Convert, so Report stays null until Convert has run.
        /// </summary>
        private ConversionReport report;

        public ACourierFileConverter()
        {
        }

        private void Cleanup()
        {
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool AddCell(ISetting setting)
        {
            bool flag = true;
            if (!this.currentColumnCells.ContainsKey(setting.Row))
            {
                this.currentColumnCells.Add(setting.Row, new CellsPair());
            }
            try
            {
                CellsPair pair = this.currentColumnCells[setting.Row];
                switch (this.currentSource)
                {
                    case Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.ReferenceFile:
                        pair.ReferenceCell = setting;
                        return flag;

                    case Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.TargetFile:
                        pair.TargetCell = setting;
                        return flag;
                }
                Debug.Assert(false);
            }
            catch (KeyNotFoundException exception)
            {
                Debug.WriteLine(exception.ToString());
                Debug.Assert(false);
            }
            return flag;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool AddColumn(Studio.Data.Driver.File.ASettingsGroup group)
        {
            bool flag = true;
            if (!this.columns.ContainsKey(group.Column))
            {
                this.columns.Add(group.Column, new ColumnsPair());
            }
            try
            {
                ColumnsPair pair = this.columns[group.Column];
                switch (this.currentSource)
                {
                    case Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.ReferenceFile:
                        pair.ReferenceColumn = group;
                        break;

                    case Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.TargetFile:
                        pair.TargetColumn = group;
                        break;

                    default:
                        Debug.Assert(false);
                        break;
                }
            }
            catch (KeyNotFoundException exception)
            {
                Debug.WriteLine(exception.ToString());
                Debug.Assert(false);
            }
            return flag;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public bool Convert()
        {
            this.report = new ConversionReport();
            this.columns = new Dictionary<int, ColumnsPair>();
            this.GetColumnsFromSource(Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.ReferenceFile, ((AFileSetting) this.ReferenceFile).SettingsCollection);
            this.GetColumnsFromSource(Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.TargetFile, ((AFileSetting) this.TargetFile).SettingsCollection);
            int count = this.columns.Count;
            int num2 = 0;
            foreach (KeyValuePair<int, ColumnsPair> current in this.columns)
            {
                ColumnsPair pair = current.Value;
                // A column found in only one file is skipped and produces no report entry.
                switch (pair.IsComplete)
                {
                    case ElementsPair.PairCompleteness.ReferenceOnly:
                    case ElementsPair.PairCompleteness.TargetOnly:
                        break;

                    case ElementsPair.PairCompleteness.Complete:
                    {
                        // Cancellation is checked once per complete column, not per cell.
                        if (base.IsProccessCanceled())
                        {
                            return false;
                        }
                        this.currentColumnCells = new Dictionary<int, CellsPair>();
                        // The reference side is gathered first, then the target side. Both fill
                        // the same row-keyed dictionary, so rows present on only one side become
                        // one-sided pairs.
                        this.GetCurrentColumnCellsFromSource(Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.ReferenceFile, pair.ReferenceColumn);
                        this.GetCurrentColumnCellsFromSource(Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.TargetFile, pair.TargetColumn);
                        int num3 = this.currentColumnCells.Count;
                        int num4 = num2 / count;
                        int num5 = 0;
                        foreach (KeyValuePair<int, CellsPair> pair2 in this.currentColumnCells)
                        {
                            ConversionReportEntry reportEntry = new ConversionReportEntry(current.Key, pair2.Key);
                            CellsPair pair3 = pair2.Value;
                            pair3.Convert(reportEntry);
                            // Counts every cell pair visited, whatever status it ends with,
                            // including rows present on only one side.
                            this.report.TotalConverted = this.report.TotalConverted + 1;
                            // This runs after pair3.Convert, so the target's ValuePresentation is
                            // read after the write. Only pairs with both cells present are
                            // compared.
                            if (((pair3.ReferenceCell != null) && (pair3.TargetCell != null)) && !pair3.ReferenceCell.ValuePresentation.Equals(pair3.TargetCell.ValuePresentation))
                            {
                                this.report.ValueDiff = this.report.ValueDiff + 1;
                            }
                            this.report.AddEntry(reportEntry);
                            num5 += 100;
                            base.RaiseProgressChanged(this, new AProgressMonitorEventArgs((num5 / num3) / count + num4, 100));
                        }
                        break;
                    }

                    default:
                        Debug.Assert(false);
                        break;
                }
                // Advances for every column, including skipped ones, so progress reflects position
                // among all columns.
                num2 += 100;
            }
            // A final 100 is sent because the integer division above can leave the last reported
            // value short of 100.
            base.RaiseProgressChanged(this, new AProgressMonitorEventArgs(100, 100));
            return true;
        }

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    this.Cleanup();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool GetColumns(ISettingsCollection settings)
        {
            for (int i = 0; i < settings.Count; i++)
            {
                ISettingElement child = settings.GetChild(i);
                if (child.IsGroup)
                {
                    ASettingsGroup group = (ASettingsGroup) child;
                    if (this.IsColumn(group))
                    {
                        this.AddColumn(group);
                    }
                    else
                    {
                        this.GetColumns(group);
                    }
                }
            }
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool GetColumnsFromSource(Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource source, ISettingsCollection settings)
        {
            this.currentSource = source;
            this.GetColumns(settings);
            this.currentSource = Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.None;
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool GetCurrentColumnCells(ISettingsCollection settings)
        {
            for (int i = 0; i < settings.Count; i++)
            {
                ISettingElement child = settings.GetChild(i);
                if (!child.IsGroup)
                {
                    ISetting setting = (ISetting) child;
                    this.AddCell(setting);
                }
            }
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool GetCurrentColumnCellsFromSource(Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource source, ISettingsCollection settings)
        {
            this.currentSource = source;
            this.GetCurrentColumnCells(settings);
            this.currentSource = Studio.Data.Driver.Courier.ACourierFileConverter.SettingsSource.None;
            return true;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected bool IsColumn(ASettingsGroup group)
        {
            return (group.Column >= 0);
        }

        public ConversionReport Report
        {
            get
            {
                return this.report;
            }
        }

        public ACourierFile ReferenceFile
        {
            get
            {
                return this.referenceFile;
            }
            set
            {
                this.referenceFile = value;
            }
        }

        public ACourierFile TargetFile
        {
            get
            {
                return this.targetFile;
            }
            set
            {
                this.targetFile = value;
            }
        }

        /// <summary>
        /// None is the resting value between walks. AddColumn and AddCell assert if they see it.
        /// </summary>
        public enum SettingsSource
        {
            None,
            ReferenceFile,
            TargetFile
        }
    }
}
