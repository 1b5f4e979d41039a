// Stand-in for Prism 2's Microsoft.Practices.Composite.Presentation.Events.DelegateReference:
// holds a subscriber's delegate strongly, or weakly so that subscribing does not keep the
// subscriber alive.
using System;
using System.Reflection;

namespace Microsoft.Practices.Composite.Presentation.Events
{
    public class DelegateReference
    {
        private readonly Delegate _delegate;
        private readonly WeakReference _weakTarget;
        private readonly MethodInfo _method;
        private readonly Type _delegateType;

        public DelegateReference(Delegate @delegate, bool keepReferenceAlive)
        {
            if (@delegate == null) throw new ArgumentNullException(nameof(@delegate));
            if (keepReferenceAlive || @delegate.Target == null)
            {
                _delegate = @delegate;
            }
            else
            {
                _weakTarget = new WeakReference(@delegate.Target);
                _method = @delegate.Method;
                _delegateType = @delegate.GetType();
            }
        }

        /// <summary>The delegate, or null once its target was collected.</summary>
        public Delegate Target
        {
            get
            {
                if (_delegate != null) return _delegate;
                var target = _weakTarget.Target;
                return target == null ? null : Delegate.CreateDelegate(_delegateType, target, _method);
            }
        }
    }
}
