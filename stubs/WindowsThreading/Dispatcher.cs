// Stand-in for WPF's System.Windows.Threading.Dispatcher (WindowsBase), whose Invoke throws
// NotImplementedException under Mono. Only what DalreLia calls: CurrentDispatcher and a synchronous
// Invoke that runs the delegate on the dispatcher's thread through WinForms' message loop.
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Threading;
using System.Windows.Forms;

namespace System.Windows.Threading
{
    public sealed class Dispatcher
    {
        [ThreadStatic] static Dispatcher current;
        readonly Thread thread = Thread.CurrentThread;
        readonly SynchronizationContext context =
            SynchronizationContext.Current as WindowsFormsSynchronizationContext ?? new WindowsFormsSynchronizationContext();

        Dispatcher() { }

        /// <summary>The dispatcher of the calling thread, created on first use.</summary>
        public static Dispatcher CurrentDispatcher => current ?? (current = new Dispatcher());

        public void Invoke(Action callback) => Invoke((Delegate)callback);

        /// <summary>Runs method(args) on the dispatcher's thread and waits; its exception is rethrown here.</summary>
        public object Invoke(Delegate method, params object[] args)
        {
            object result = null;
            Exception error = null;
            SendOrPostCallback run = _ =>
            {
                try { result = method.DynamicInvoke(args); }
                catch (TargetInvocationException ex) { error = ex.InnerException; }
            };
            if (Thread.CurrentThread == thread) run(null); else context.Send(run, null);
            if (error != null) ExceptionDispatchInfo.Capture(error).Throw();
            return result;
        }
    }
}
