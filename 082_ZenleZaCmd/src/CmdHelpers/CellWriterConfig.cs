/*
 * Turns a list of cell assignment strings into ACourierSettingCell entries on top of a copied
 * GlobalConfig, together with a flag for missing cells. The constructor runs each string through
 * ParseParam and throws on the first one that ParseParam rejects.
 */
using ZenleZa.Data;
using ZenleZa.Transfer.Common;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace ZenleZa.Cmd.CmdHelpers
{
    public class CellWriterConfig : GlobalConfig
    {
        public List<ACourierSettingCell> cells = new List<ACourierSettingCell>();
        public bool continueOnMissingCell;

        private bool ParseParam(string cell)
        {
            cell = cell.Trim();

            // Blank or whitespace-only entries add no cell and still count as valid.
            if (cell.Length < 1)
            {
                return true;
            }

            // Expects text like "[1A0F]=value": group 1 holds the hex digits inside the brackets
            // and group 2 holds everything after the equals sign, untrimmed.
            Match m = Regex.Match(cell, @"\s*\[\s*([0-9a-fA-F]+)\s*\]\s*=(.*)");
            if (m.Groups.Count != 3)
            {
                return false;
            }

            cells.Add(new ACourierSettingCell(m.Groups[1].Value, m.Groups[2].Value));
            return true;
        }

        public CellWriterConfig(GlobalConfig toCopy, List<string> paramList, bool continueOnMissingCell)
            : base(toCopy)
        {
            cells.Clear();
            foreach (var param in paramList)
            {
                if (!ParseParam(param))
                {
                    throw new Exception($"Invalid format of cell '{param}'");
                }
            }

            this.continueOnMissingCell = continueOnMissingCell;
        }
    }
}
