/*
 * Reports that a view model finished loading one data segment. The GUID and segment string let
 * receivers match the completion to a sender and segment, and the success flag defaults to true,
 * so a failure must be passed explicitly as false.
 */
using System;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ViewModelDataLoadCompleteMessage
    {
        private readonly Guid uniqueIdentifier;
        private readonly string segmentIdentifier;
        private readonly bool successful;

        public ViewModelDataLoadCompleteMessage(Guid uniqueIdentifier, string segmentIdentifier, bool successful = true)
        {
            this.uniqueIdentifier = uniqueIdentifier;
            this.segmentIdentifier = segmentIdentifier;
            this.successful = successful;
        }

        public Guid UniqueIdentifier => uniqueIdentifier;
        public string SegmentIdentifier => segmentIdentifier;
        public bool Successful => successful;
    }
}
