// A stand-in for the Visual Studio host that gives the package only what it asks for.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;

namespace VisualStudio.Host
{
    /// <summary>
    /// Makes an object of the SDK's interfaces out of a plain class: a call of an interface member runs the
    /// class's public method of the same name and parameter types (a property's get_/set_ method included).
    /// Every other member throws NotSupportedException.
    /// </summary>
    internal sealed class StandIn : RealProxy, IRemotingTypeInfo
    {
        private readonly object _target;
        private readonly Type[] _interfaces;

        private StandIn(object target, Type[] interfaces) : base(interfaces[0])
        {
            _target = target;
            _interfaces = interfaces;
        }

        /// <summary>An object that is a T (and each of moreInterfaces) answered by target.</summary>
        internal static T Make<T>(object target, params Type[] moreInterfaces) where T : class
        {
            return (T)new StandIn(target, new[] { typeof(T) }.Concat(moreInterfaces).ToArray()).GetTransparentProxy();
        }

        /// <summary>The plain object behind an object made by Make.</summary>
        internal static object TargetOf(object made)
        {
            return ((StandIn)RemotingServices.GetRealProxy(made))._target;
        }

        public string TypeName { get; set; }

        public bool CanCastTo(Type fromType, object o)
        {
            return _interfaces.Any(fromType.IsAssignableFrom);
        }

        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            MethodInfo method = _target.GetType().GetMethod(call.MethodName, BindingFlags.Public | BindingFlags.Instance,
                                                            null, (Type[])call.MethodSignature, null);
            if (method == null)
            {
                return new ReturnMessage(new NotSupportedException(string.Format(
                    "{0}.{1} is not given by the Visual Studio host stand-in.", call.MethodBase.DeclaringType, call.MethodName)), call);
            }
            object[] args = call.Args;
            try
            {
                object result = method.Invoke(_target, args);
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }
            catch (TargetInvocationException e)
            {
                return new ReturnMessage(e.InnerException, call);
            }
        }
    }
}
