using System;
using System.ComponentModel;

namespace TELDEDOR.HostTools.Common.Controls
{
    /// <summary>Names the concrete class that stands for an abstract control where one must be made.</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class ConcreteClassAttribute : Attribute
    {
        public ConcreteClassAttribute(Type concreteClass)
        {
            ConcreteClass = concreteClass;
        }

        public Type ConcreteClass { get; private set; }
    }

    /// <summary>
    /// A type description provider that, for a class marked with ConcreteClassAttribute, describes
    /// and makes its concrete class instead, so that a designer can show and create an abstract
    /// control. Every other class is described as usual.
    /// </summary>
    public class GeneralConcreteClassProvider : TypeDescriptionProvider
    {
        public GeneralConcreteClassProvider()
            : base(TypeDescriptor.GetProvider(typeof(object)))
        {
        }

        private static Type Concrete(Type objectType)
        {
            ConcreteClassAttribute lAttribute = objectType == null ? null
                : (ConcreteClassAttribute)Attribute.GetCustomAttribute(objectType, typeof(ConcreteClassAttribute), false);
            return lAttribute != null && objectType.IsAbstract ? lAttribute.ConcreteClass : objectType;
        }

        public override Type GetReflectionType(Type objectType, object instance)
        {
            return base.GetReflectionType(Concrete(objectType), instance);
        }

        public override object CreateInstance(IServiceProvider provider, Type objectType, Type[] argTypes, object[] args)
        {
            return base.CreateInstance(provider, Concrete(objectType), argTypes, args);
        }
    }
}
