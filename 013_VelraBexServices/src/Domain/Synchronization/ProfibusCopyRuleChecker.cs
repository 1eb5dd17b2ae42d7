/*
 * Tracks which slots of a Profibus list are free, taken or reserved, so that entries are copied
 * only where they fit. The constructor builds one reservation per list slot from the list's
 * current values and marks slots whose offsets are named by the entries to copy. CanCopy checks a
 * requested entry against that map. UpdateStatusAfterCopy must then be called after each copy so
 * later checks see the new layout. A multi-slot entry owns its first slot as Taken and the
 * following slots as Reserved, which link back to it through Parent.
 */
using System.Collections.Generic;
using System.Linq;
using DataModel.G5;
using VelraBex.Services.Domain.Synchronization;

namespace VelraBex.Services.Domain.Synchronization
{
    public class ProfibusCopyRuleChecker
    {
        /// <summary>
        /// Keyed by slot index from 0 to the list length minus one, with every index present.
        /// </summary>
        private Dictionary<int, ProfibusEntryReservation> profibusReservations;
        private ProfibusList profibusList;

        public ProfibusCopyRuleChecker(ProfibusList profibusList, IList<SynchronizedProfibusEntryParameter> entries)
        {
            this.profibusList = profibusList;
            this.profibusReservations = GetProfibusListEntryStatus(profibusList, entries);
        }

        /// <summary>
        /// Frees the block starting at the offset if that slot was Taken, then takes the new length
        /// there. Example: copying a length-3 entry to offset 5 makes slot 5 Taken with length 3
        /// and slots 6 and 7 Reserved.
        /// </summary>
        public void UpdateStatusAfterCopy(SynchronizedProfibusEntryParameter entryParameter)
        {
            int offset = entryParameter.GetParsedOffset();
            Clear(offset);
            TakeReservations(offset, entryParameter.Length);
        }

        /// <summary>
        /// Checks run in order. An offset of -1 (unparsable) or one past the list end is refused,
        /// and a one-slot entry may go on any Taken or Empty slot. A longer entry on a Taken or
        /// Empty slot, or on a Reserved slot whose owner is being copied, needs every following
        /// slot to allow copying. Anything else falls back to whether the slot itself is marked
        /// ToCopy.
        /// </summary>
        public bool CanCopy(SynchronizedProfibusEntryParameter entryParameter)
        {
            int offset = entryParameter.GetParsedOffset();
            if (offset == -1 || offset >= profibusList.Entries.Length)
            {
                return false;
            }

            var item = profibusReservations[offset];

            if (item.EntryStatus == ProfibusEntryStatus.Taken || item.EntryStatus == ProfibusEntryStatus.Empty)
            {
                if (entryParameter.Length == 1)
                {
                    return true;
                }
            }

            if (item.EntryStatus == ProfibusEntryStatus.Taken || item.EntryStatus == ProfibusEntryStatus.Empty || (item.EntryStatus == ProfibusEntryStatus.Reserved && item.Parent?.ToCopy == true))
            {
                return GetCopyValue(offset, entryParameter);
            }

            // Reached for Undefined slots and for Reserved slots whose owner is not being copied,
            // such as the middle of a multi-slot entry that stays in place.
            return item.ToCopy;
        }

        /// <summary>
        /// Checks only the slots after the first, since the caller has already judged the first
        /// one.
        /// </summary>
        private bool GetCopyValue(int offset, SynchronizedProfibusEntryParameter entryParameter)
        {
            // An entry running past the end of the list cannot be copied.
            for (int i = offset + 1; i < offset + entryParameter.Length; i++)
            {
                // A following slot may be used if it is Empty, marked ToCopy, or Reserved under an
                // owner marked ToCopy. Example: offset 2 with length 3 needs slots 3 and 4 to
                // pass.
                if (!profibusReservations.TryGetValue(i, out var reservation) || !reservation.CanCopy)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Only a Taken slot frees its block, and Empty, Reserved or Undefined slots are left as
        /// they are. The freed slots keep their Parent links and ToCopy flags.
        /// </summary>
        private void Clear(int offset)
        {
            var item = profibusReservations[offset];
            if (item.EntryStatus == ProfibusEntryStatus.Taken)
            {
                var length = item.Length;
                for (int i = offset; i < offset + length; i++)
                {
                    profibusReservations[i].Clear();
                }
            }
        }

        /// <summary>
        /// The first slot records the whole length, and each following slot becomes Reserved with
        /// length 1. Parent and DependingItems links are not updated here.
        /// </summary>
        private void TakeReservations(int offset, int length)
        {
            profibusReservations[offset].Take(length);
            for (int i = offset + 1; i < offset + length; i++)
            {
                profibusReservations[i].Reserve();
            }
        }

        /// <summary>
        /// Single pass over the list. A Taken entry of length n makes the next n-1 slots Reserved
        /// without reading their values, links each one to it as Parent, and adds each to the
        /// owner's DependingItems.
        /// </summary>
        private Dictionary<int, ProfibusEntryReservation> GetProfibusListEntryStatus(ProfibusList profibusList, IList<SynchronizedProfibusEntryParameter> entryParams)
        {
            var profibusDictionary = new Dictionary<int, ProfibusEntryReservation>();
            int toBeReserved = 0;
            ProfibusEntryReservation toBeReservedParentItem = null;

            for (int i = 0; i < profibusList.Entries.Length; i++)
            {
                // The continue below skips the ToCopy marking, so Reserved slots are never copy
                // targets themselves.
                if (toBeReserved > 0)
                {
                    profibusDictionary[i] = new ProfibusEntryReservation(ProfibusEntryStatus.Reserved, 1);
                    --toBeReserved;
                    profibusDictionary[i].Parent = toBeReservedParentItem;
                    toBeReservedParentItem?.DependingItems.Add(profibusDictionary[i]);

                    if (toBeReserved == 0)
                    {
                        toBeReservedParentItem = null;
                    }

                    profibusDictionary[i].Index = i;
                    continue;
                }

                var item = profibusList.Entries[i];

                // Rows with fewer than three values are Undefined and, because of the continue,
                // are never marked ToCopy.
                if (item.Values.Length < 3)
                {
                    profibusDictionary[i] = new ProfibusEntryReservation(ProfibusEntryStatus.Undefined, 0);
                    profibusDictionary[i].Index = i;
                    continue;
                }

                bool allEmpty = true;
                // The last value is left out of the emptiness test, and a row whose other cells
                // are all dashes or empty is Empty; a null cell counts as filled.
                for (int j = 0; j < item.Values.Length - 1; j++)
                {
                    if (item.Values[j] != "-" && item.Values[j] != string.Empty)
                    {
                        allEmpty = false;
                        break;
                    }
                }

                if (allEmpty)
                {
                    profibusDictionary[i] = new ProfibusEntryReservation(ProfibusEntryStatus.Empty, 0);
                    profibusDictionary[i].Index = i;
                }
                else if (int.TryParse(item.Values[1], out int itemLength))
                {
                    // The second value is the entry length; for example, a length of 3 reserves
                    // the next two slots, while a length of 1 reserves nothing and sets no parent.
                    profibusDictionary[i] = new ProfibusEntryReservation(ProfibusEntryStatus.Taken, itemLength);
                    toBeReserved = itemLength - 1;
                    if (itemLength > 1)
                    {
                        toBeReservedParentItem = profibusDictionary[i];
                    }

                    profibusDictionary[i].Index = i;
                }
                else
                {
                    // Non-empty rows whose length cell does not parse are Undefined.
                    profibusDictionary[i] = new ProfibusEntryReservation(ProfibusEntryStatus.Undefined, 0);
                    profibusDictionary[i].Index = i;
                }

                // Every entry's offset is parsed again for each slot, and a match marks the slot
                // as a copy target.
                if (entryParams.Any(entry => entry.GetParsedOffset() == i))
                {
                    profibusDictionary[i].ToCopy = true;
                }
            }

            return profibusDictionary;
        }
    }

    /// <summary>
    /// Per-slot state in the checker's map: the status, the length, whether the slot is a copy
    /// target, and, for Reserved slots built from the list, the Taken slot that owns it.
    /// </summary>
    internal class ProfibusEntryReservation
    {
        public ProfibusEntryReservation(ProfibusEntryStatus status, int length)
        {
            EntryStatus = status;
            this.Length = length;
            DependingItems = new List<ProfibusEntryReservation>();
        }
        
        public ProfibusEntryStatus EntryStatus { get; set; }
        public int Length { get; set; }
        public bool ToCopy { get; set; }

        public List<ProfibusEntryReservation> DependingItems { get; set; }
        public ProfibusEntryReservation Parent { get; set; }
        public int Index { get; set; }

        public void Clear()
        {
            EntryStatus = ProfibusEntryStatus.Empty;
            Length = 0;
        }

        public void Take(int length)
        {
            EntryStatus = ProfibusEntryStatus.Taken;
            Length = length;
        }

        public void Reserve()
        {
            EntryStatus = ProfibusEntryStatus.Reserved;
            Length = 1;
        }

        /// <summary>
        /// True when the slot is free, is itself a copy target, or is reserved by an entry that is
        /// being copied.
        /// </summary>
        public bool CanCopy => EntryStatus == ProfibusEntryStatus.Empty || ToCopy || (EntryStatus == ProfibusEntryStatus.Reserved && Parent?.ToCopy == true);
    }
}
