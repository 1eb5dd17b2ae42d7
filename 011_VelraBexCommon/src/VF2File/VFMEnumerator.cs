using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Exceptions;
using System;
using System.Collections.Generic;

namespace VelraBex.Common.VF2File
{
    /// <summary>
    /// Enumerator súboru s príponou vfm, keď začne emumerovať tak vynechá všetky riadky resp. javíha ako keby neboli ak nesplnia podmienku vyskytujúcu sa v tele štruktúry <see cref="TemplateConditionSection"/>
    /// </summary>
    public class VFMEnumerator : VF2Enumerator
    {
        /// <summary>
        /// Uchováva informáciu o aktuálnej úrovni zanorenia od 1.
        /// </summary>
        protected int _conditionNestingLevel;

        /// <summary>
        /// Stack uchovávajúci informácie o cestách v súbore. Každá štruktúra obsahuje informáciu o svojej podmienke.
        /// </summary>
        protected Stack<TemplateConditionSection> _conditionStack;

        /// <summary>
        /// True ak by sa mali riadky vynechávať.
        /// </summary>
        protected bool _skipping;

        /// <summary>
        /// Obsahuje premenné obsahujúce informáciu o hodnotách v riadku podmienky
        /// </summary>
        protected Dictionary<string, string> _templateParams;

        /// <summary>
        /// Vytvorí nový VFMEnumerator aplikujúci šablónu a vynechávajúci nepotrebné riadky.
        /// </summary>
        /// <param name="reader">Reader na čítanie súboru s vf2.</param>
        /// <param name="filename">Názov súboru (nie plná cesta).</param>
        /// <param name="templateParams">Parametre aplikovanej šablóny (podmienka v tele).</param>
        /// <param name="vf2Logger">Objekt na logovanie chýb.</param>
        public VFMEnumerator(Common.Utils.IEPFileReader reader, string filename, Dictionary<string, string> templateParams, VF2ErrorLogger vf2Logger)
            : base(reader, filename, vf2Logger)
        {
            _templateParams = templateParams;
            _conditionStack = new Stack<TemplateConditionSection>();
        }

        /// <summary>
        /// <see cref="VF2Enumerator.MoveNext"/>.
        /// </summary>
        public override bool MoveNext()
        {
            while (true)
            {
                Current = Reader.Reader.ReadLine();

                if (Current == null)
                {
                    // End of file with no open #if means the terminating line checked by
                    // IsEndOfEnumeration never appeared.
                    if (_conditionStack.Count == 0)
                    {
                        _vf2Logger.Log("Unexpected end of file.");
                        throw new InvalidVF2TemplateException(nameof(VFMEnumerator) + "." + nameof(MoveNext) + "  " + "Unexpected end of file");
                    }
                    _vf2Logger.Log("Unbalanced #if segments - #if without #end.", LineNo, true);
                    throw new InvalidVF2TemplateException(nameof(VFMEnumerator) + "." + nameof(MoveNext) + "  " + "Unbalanced #if segments in VFM");
                }

                LineNo++;

                // Checked before directive handling, so the end marker ends enumeration even
                // inside a skipped branch.
                if (IsEndOfEnumeration())
                {
                    return false;
                }

                if (Current.StartsWith("#if ", StringComparison.Ordinal))
                {
                    // The nesting level counts every #if, including ones inside skipped branches;
                    // the stack holds only the #if lines that were evaluated.
                    _conditionNestingLevel++;

                    // Inside a skipped branch the condition is not evaluated or pushed, so the
                    // nesting level runs ahead of the stack count.
                    if (!_skipping)
                    {
                        var conditionSection = new TemplateConditionSection(Current.Substring("#if ".Length));
                        LogConditionError(conditionSection);
                        _conditionStack.Push(conditionSection);

                        if (!conditionSection.Matches(_templateParams))
                        {
                            _skipping = true;
                        }
                    }

                    // Directive lines are never returned to the caller.
                    continue;
                }
                else if (Current.StartsWith("#else", StringComparison.Ordinal))
                {
                    TemplateConditionSection conditionSection;

                    // Nested #if inside the skipped branch
                    if (_skipping && _conditionNestingLevel > _conditionStack.Count)
                    {
                        continue;
                    }

                    // Without matching if
                    if ((_conditionStack.Count == 0) || ((conditionSection = _conditionStack.Peek()).Closed))
                    {
                        _vf2Logger.Log("#else or #elseif without #if.", Current, LineNo);

                        EPLogger.Current.Warn(LogPrefix.VF2FileCommonPrefix, $"{nameof(VFMEnumerator)}.{nameof(MoveNext)}  #else or #elseif without #if", null, Current);
                    }
                    else
                    {
                        // A level above the stack count means this #else belongs to a nested #if
                        // inside a skipped branch and must not change skipping.
                        if (_skipping && _conditionNestingLevel > _conditionStack.Count)
                        {
                            // Inner if inside the skipped branch
                            continue;
                        }

                        // "#elseif " is tested after the "#else" prefix because both start with
                        // "#else".
                        if (Current.StartsWith("#elseif ", StringComparison.Ordinal))
                        {
                            // #elseif
                            conditionSection.SetCondition(Current.Substring("#elseif ".Length));
                            LogConditionError(conditionSection);
                        }
                        else
                        {
                            // #else
                            conditionSection.Close();
                        }

                        // Skipping is recomputed from the section's current condition, so a later
                        // branch can switch output back on.
                        _skipping = !conditionSection.Matches(_templateParams);
                    }

                    continue;
                }
                else if (Current.StartsWith("#end", StringComparison.Ordinal))
                {
                    _conditionNestingLevel--;

                    if (_conditionStack.Count == 0)
                    {
                        _vf2Logger.Log("Unbalanced #if segments - #end without #if.", Current, LineNo);
                        EPLogger.Current.Error(LogPrefix.VF2FileCommonPrefix, $"{nameof(VFMEnumerator)}.{nameof(MoveNext)}  Unbalanced #if segments in VFM");

                        // After an unmatched #end the state is reset to top level so the rest of
                        // the file is still read.
                        _conditionNestingLevel = 0;
                        _skipping = false;
                    }

                    // The section is popped only when this #end closes an evaluated #if; an #end
                    // of a skipped nested #if only lowers the level.
                    if (_conditionNestingLevel < _conditionStack.Count)
                    {
                        _skipping = false;
                        _conditionStack.Pop();
                    }

                    continue;
                }

                // Ordinary lines are returned only outside skipped branches; skipped ones are read
                // and dropped.
                if (!_skipping)
                {
                    break;
                }
            }

            return true;
        }

        /// <summary>
        /// Komplexne zaloguje chybu.
        /// </summary>
        /// <param name="conditionSection">Sekcia podmienky, ktorej chyba sa loguje.</param>
        protected void LogConditionError(TemplateConditionSection conditionSection)
        {
            if (conditionSection.ErrorInCondition)
            {
                _vf2Logger.Log("Error in condition.", Current, LineNo);
                EPLogger.Current.Warn(LogPrefix.VF2FileCommonPrefix, $"{nameof(VFMEnumerator)}.{nameof(LogConditionError)}  Error in condition", null, Current);
            }
        }
    }
}
