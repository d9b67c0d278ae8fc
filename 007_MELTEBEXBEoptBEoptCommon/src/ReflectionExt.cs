/*
 * Reads and writes a public instance field by name through reflection on the object's runtime
 * type. GetAttr returns the field's value boxed, and SetAttr assigns one. Properties are not
 * matched, and a null object fails at GetType.
 */
using System;
using System.Reflection;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public static class ReflectionExt
    {
        public static object GetAttr(this object obj, string name)
        {
            Type type = obj.GetType();
            BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.GetField;
            return type.InvokeMember(name, flags, Type.DefaultBinder, obj, null);
        }

        public static void SetAttr(this object obj, string name, object val)
        {
            Type type = obj.GetType();
            BindingFlags flags = BindingFlags.Public | BindingFlags.Instance | BindingFlags.SetField;
            type.InvokeMember(name, flags, Type.DefaultBinder, obj, new object[] { val });
        }
    }
}
