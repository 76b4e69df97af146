/*
 * Pairs two short sequences and describes the alignment as a code per step. As written, GapPenalty
 * always reads 0 and GetAlignment returns an empty array, before or after Execute.
 */
using System;
using System.Collections.Generic;

namespace CytaDex {
    public class SequenceAlign : IDisposable {

        /// <summary>
        /// Aligned, GapA, GapB and Miss have the fixed values 0 to 3.
        /// </summary>
        public enum AlignCode {
            Aligned = 0, GapA = 1, GapB = 2, Miss = 3
        };

        public SequenceAlign(IList<short> a, IList<short> b) { }

        private void ReleaseManaged() { }

        private void ReleaseUnmanaged() { }

        /// <summary>
        /// The setter discards its value, so a penalty of 5 still reads back as 0.
        /// </summary>
        public int GapPenalty {
            get { return 0; }
            set { }
        }

        public void Execute() { }

        public AlignCode[] GetAlignment() { return new AlignCode[0]; }

        protected virtual void Dispose(bool disposing) { }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
