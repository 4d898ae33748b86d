// Stand-in for CSLA .NET's Csla.DataPortal: creates, fetches, saves and executes business objects
// in this process by calling their own DataPortal_XYZ methods, public or not, choosing the overload
// whose parameter best fits the criteria's type. Written for this program from its callers.
using System;
using System.Reflection;
using System.Runtime.ExceptionServices;

namespace Csla
{
    public static class DataPortal
    {
        /// <summary>A new object, set up by DataPortal_Create (with the criteria if given), with its rules checked.</summary>
        public static T Create<T>(object criteria = null)
        {
            T obj = NewObject<T>();
            if (criteria == null)
                Call(obj, "DataPortal_Create");
            else
                Call(obj, "DataPortal_Create", criteria);
            Core.BusinessBase editable = obj as Core.BusinessBase;
            if (editable != null)
            {
                editable.MarkNew();
                editable.ValidationRules.CheckRules();
            }
            return obj;
        }

        /// <summary>An existing object, loaded by the DataPortal_Fetch overload that fits the criteria.</summary>
        public static T Fetch<T>(object criteria)
        {
            T obj = NewObject<T>();
            Call(obj, "DataPortal_Fetch", criteria);
            Core.BusinessBase editable = obj as Core.BusinessBase;
            if (editable != null)
                editable.MarkOld();
            return obj;
        }

        /// <summary>Saves the object: an editable object is deleted, inserted or updated according to
        /// its state, a list runs its DataPortal_Update.</summary>
        public static T Update<T>(T obj)
        {
            Core.BusinessBase editable = obj as Core.BusinessBase;
            if (editable == null)
            {
                Call(obj, "DataPortal_Update");
            }
            else if (editable.IsDeleted)
            {
                if (!editable.IsNew)
                    Call(obj, "DataPortal_DeleteSelf");
                editable.MarkNew();
            }
            else
            {
                Call(obj, editable.IsNew ? "DataPortal_Insert" : "DataPortal_Update");
                editable.MarkOld();
            }
            return obj;
        }

        public static T Execute<T>(T command) where T : CommandBase
        {
            Call(command, "DataPortal_Execute");
            return command;
        }

        private static T NewObject<T>()
        {
            return (T)Activator.CreateInstance(typeof(T), true);
        }

        private static void Call(object target, string method, params object[] args)
        {
            MethodInfo best = null;
            int bestDistance = int.MaxValue;
            for (Type type = target.GetType(); type != null; type = type.BaseType)
            {
                foreach (MethodInfo candidate in type.GetMethods(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                {
                    if (candidate.Name != method || candidate.GetParameters().Length != args.Length)
                        continue;
                    int distance = args.Length == 0 ? 0 : Distance(args[0], candidate.GetParameters()[0].ParameterType);
                    if (distance < bestDistance)
                    {
                        best = candidate;
                        bestDistance = distance;
                    }
                }
            }
            if (best == null)
                throw new NotSupportedException(target.GetType().Name + " has no " + method +
                    (args.Length == 0 ? "()" : "(" + (args[0] == null ? "Nothing" : args[0].GetType().Name) + ")") + ".");
            try
            {
                best.Invoke(target, args);
            }
            catch (TargetInvocationException ex)
            {
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
            }
        }

        /// <summary>How far the criteria's type is from a parameter type: 0 for the same type, one
        /// more per base class, int.MaxValue when it does not fit.</summary>
        private static int Distance(object criteria, Type parameterType)
        {
            if (criteria == null)
                return parameterType.IsValueType ? int.MaxValue : 0;
            if (!parameterType.IsInstanceOfType(criteria))
                return int.MaxValue;
            int distance = 0;
            for (Type type = criteria.GetType(); type != null; type = type.BaseType, distance++)
                if (type == parameterType)
                    return distance;
            return distance;
        }
    }
}
