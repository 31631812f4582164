/*
 * Enumerates combinations of candidates for table fields. CTableCandidates holds one
 * CTableCandidate per search region, and Add fills it with field indices for each type.
 * CPermutationIndex starts each position at its highest candidate slot and counts down like an
 * odometer, with the last position changing fastest and -1 meaning that position takes no
 * candidate. Decrease moves to the next combination and skips those that leave a required position
 * empty. AsFieldCandIndex, IsValid and ContainsAllRequiredFields translate and check the current
 * combination through the CTableCandidates passed to Init.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Zendelor.DRecoResult.Interop;
using BRAROZO.X4D.CAT;

namespace DContextEngine.Finders
{
    internal class CTableCandidates
    {
        CTableCandidate[] Candidates;
        public int Count { get { return Counter; } }
        int Counter = 0;

        public CTableCandidates(List<RegionDefinition> SearchFields)
        {
            // There is one slot per search field, in the same order, so type i in Add refers to
            // SearchFields[i].
            Counter = SearchFields.Count;
            Candidates = new CTableCandidate[Counter];

            for (int i = 0; i < Counter; i++)
            {
                RegionDefinition Field = SearchFields[i];
                Candidates[i] = new CTableCandidate(Field);
            }
        }

        public CTableCandidate this[int Index]
        {
            get { return Candidates[Index]; }
        }

        public void Add(int CandidateType, int CandidateField)
        {
            // CandidateType is a position in SearchFields; a value outside 0..Count-1 throws
            // IndexOutOfRangeException.
            Candidates[CandidateType].Add(CandidateField);
        }
    }


    internal class CPermutationIndex
    {
        /// <summary>
        /// Holds the slot chosen in each position's candidate list, or -1 when that position takes
        /// no candidate.
        /// </summary>
        int[] _CurrentPermutation;
        /// <summary>
        /// Start values that positions right of a decremented one are reset to.
        /// </summary>
        int[] InitialPermutation;
        bool[] Required = null;
        CTableCandidates MyCandidates;

        /// <summary>
        /// Only this overload sets MyCandidates, which AsFieldCandIndex, IsValid and
        /// ContainsAllRequiredFields read.
        /// </summary>
        public void Init(CTableCandidates Candidates)
        {
            _CurrentPermutation = new int[(Candidates.Count)];
            InitialPermutation = new int[(Candidates.Count)];
            this.Required = new Boolean[Candidates.Count];
            for (int i = 0; i < Candidates.Count; i++)
            {
                _CurrentPermutation[i] = -1;
                var Candidate = Candidates[i];
                // A null candidate starts and stays at -1 and counts as not required.
                if (Candidate != null)
                {
                    this.Required[i] = Candidate.IsRequired;
                    _CurrentPermutation[i] = Candidate.UBound;
                }
                InitialPermutation[i] = _CurrentPermutation[i];
            }
            MyCandidates = Candidates;
        }

        /// <summary>
        /// Start values are Count-1, so an empty list starts at -1. Required is sized from
        /// SearchFields and is read per position by Decrease.
        /// </summary>
        public void Init(List<List<IRecoItem>> Candidates, List<RegionDefinition> SearchFields)
        {
            _CurrentPermutation = new int[(Candidates.Count)];
            InitialPermutation = new int[(Candidates.Count)];
            for (int i = 0; i < Candidates.Count; i++)
            {
                _CurrentPermutation[i] = -1;
                List<IRecoItem> Candidate = Candidates[i];
                _CurrentPermutation[i] = Candidate.Count - 1;
                InitialPermutation[i] = _CurrentPermutation[i];
            }
            Required = new Boolean[SearchFields.Count];
            for (int i = 0; i < SearchFields.Count; i++) Required[i] = SearchFields[i].Required;
        }

        /// <summary>
        /// Positions follow the dictionary's key enumeration order, and each one is required.
        /// </summary>
        public void Init(Dictionary<double, List<Footer.VATTripleClass>> TripleAlternatives)
        {
            int Count = TripleAlternatives.Count;
            _CurrentPermutation = new int[(Count)];
            InitialPermutation = new int[(Count)];
            Required = new Boolean[Count];

            for (int i = 0; i < Count; i++)
            {
                double keyValue = TripleAlternatives.Keys.ElementAt(i);
                List<Footer.VATTripleClass> Candidate = TripleAlternatives[keyValue];
                _CurrentPermutation[i] = Candidate.Count - 1;
                InitialPermutation[i] = _CurrentPermutation[i];
                Required[i] = true;
            }
        }

        public int[] CurrentPermutation { get { return _CurrentPermutation; } }

        /// <summary>
        /// Returns true after moving to another combination and false when none is left. After a
        /// successful step it scans for any required position at -1 and, if one is found, steps
        /// again recursively, so a true result never leaves a required position negative. The
        /// combination set by Init is never produced by this method.
        /// </summary>
        public bool Decrease()
        {
            int Position = _CurrentPermutation.GetUpperBound(0);
            try
            {
                bool res = Decrease(Position);
                if (res == true)
                {
                    bool RetryRequired = false;
                    for (int i = 0; i < _CurrentPermutation.Count(); i++)
                    {
                        if (_CurrentPermutation[i] < 0)
                        {
                            if (Required[i])
                            {
                                RetryRequired = true;
                                break;
                            }
                        }
                    }
                    if (RetryRequired) return Decrease();
                }
                return res;
            }
            catch (Exception Ex)
            {
                string s = Ex.Message;
                throw;
            }
        }

        /// <summary>
        /// Decrements Position. At -2 the position wraps to -1 and the step carries into the
        /// position to its left; otherwise every position to its right returns to its start value.
        /// With start [1,1] and nothing required the sequence is [1,0], [1,-1], [0,1], [0,0],
        /// [0,-1], [-1,1], [-1,0], [-1,-1], then false.
        /// </summary>
        bool Decrease(int Position)
        {
            // A carry out of the leftmost position succeeds only if some position is still above 0
            // or a non-required one is at 0.
            if (Position < 0)
            {
                for (int i = 0; i < _CurrentPermutation.Count(); i++)
                {
                    if (_CurrentPermutation[i] > 0) return true;
                    if (this.Required != null)
                    {
                        if (this.Required[i]) continue;
                        if (_CurrentPermutation[i] == 0) return true;
                    }
                }
                return false;
            }
            --_CurrentPermutation[Position];
            if (_CurrentPermutation[Position] == -2)
            {
                _CurrentPermutation[Position] = -1;
                return Decrease(Position - 1);
            }
            else
            {
                for (int i = (Position + 1); i < _CurrentPermutation.Count(); i++) _CurrentPermutation[i] = InitialPermutation[i];
                // A position at -1 stands as a combination only when it is not required; a
                // required one carries further left.
                if (_CurrentPermutation[Position] >= 0) return true;
                if (this.Required != null)
                {
                    if (!this.Required[Position])
                    {
                        if (_CurrentPermutation[Position] == -1) return true;
                    }
                }
                return Decrease(Position - 1);
            }
        }

        /// <summary>
        /// Returns false when two positions map to the same field index or when every position is
        /// empty, e.g. [3,-1,3] and [-1,-1] fail while [2,5] passes.
        /// </summary>
        public bool IsValid()
        {
            HashSet<int> Values = new HashSet<int>();
            CFieldCandIndex FCI = this.AsFieldCandIndex;
            for (int i = FCI.Ubound; i >= 0; --i)
            {
                if (FCI[i] < 0) continue;
                int value = FCI[i];
                if (Values.Contains(value)) return false;
                Values.Add(value);
            }
            if (Values.Count == 0) return false;
            return true;
        }

        public int this[int Index]
        {
            get { return _CurrentPermutation[Index]; }
        }

        /// <summary>
        /// Translates each slot into the value held at that slot of the position's CTableCandidate;
        /// -1 stays -1.
        /// </summary>
        public CFieldCandIndex AsFieldCandIndex
        {
            get
            {
                CFieldCandIndex FieldCandIndex = new CFieldCandIndex();
                for (int i = 0; i <= _CurrentPermutation.GetUpperBound(0); i++)
                {
                    int CandidateIndex = _CurrentPermutation[i];
                    if (CandidateIndex == -1)
                    {
                        FieldCandIndex[i] = -1;
                    }
                    else
                    {
                        FieldCandIndex[i] = MyCandidates[i][CandidateIndex];
                    }
                }
                return FieldCandIndex;
            }
        }

        // Check if candidates contain all required fields
        public bool ContainsAllRequiredFields(TableItems CurrentLine)
        {
            // Each required field must map to an index of at least 0 and below CurrentLine.Count.
            CFieldCandIndex FieldCandIndex = this.AsFieldCandIndex;
            for (int i = 0; i < MyCandidates.Count; i++)
            {
                if (MyCandidates[i].IsRequired)
                {
                    int Index = FieldCandIndex[i];
                    if (Index < 0) return false;
                    if (Index >= CurrentLine.Count) return false;
                }
            }
            return true;
        }


    }
}
