/*
 * Broadcasts that an item view model of reference type T was selected. Besides the item and the
 * sender's GUID, it carries a MatchOn predicate over two T values, which receivers can use to find
 * their own matching item. An optional scope string, null by default, can narrow which receivers
 * react.
 */
using System;

namespace Tormevo.Clinic.App.Messaging.Messages.App
{
    public class ViewModelItemSelectedMessage<T> where T: class
    {
        private readonly Guid senderIdentifier;
        private readonly T itemViewModel;
        private readonly Func<T, T, bool> matchOn;
        private readonly string scope;

        public ViewModelItemSelectedMessage(Guid senderIdentifier, T itemViewModel, Func<T, T, bool> matchOn, string scope = null)
        {
            this.senderIdentifier = senderIdentifier;
            this.itemViewModel = itemViewModel;
            this.matchOn = matchOn;
            this.scope = scope;
        }

        public Guid SenderIdentifier => senderIdentifier;
        public T ItemViewModel => itemViewModel;
        public Func<T, T, bool> MatchOn => matchOn;
        public string Scope => scope;
    }
}
