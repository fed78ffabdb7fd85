/*
 * Copies values between objects by matching public property names through reflection. Every public
 * entry point builds or takes the target object and hands both objects to CopyProperties.
 * CopyProperties copies only simple-typed properties and skips names in an exclusion list. The
 * list variants repeat this for each element and collect the results.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic.CompilerServices;

namespace Lorvivex.DigiFactIn.HotFolder.Config.Utilidades
{
    
    public static class Mapping
    {
        /// <summary>
        /// Only these types, plus primitives and enums, are copied; a long? or decimal property,
        /// for example, is skipped.
        /// </summary>
        private static List<Type> MapeableTypes = new List<Type> { typeof(string), typeof(DateTime), typeof(int?), typeof(DateTime?) };
        
        public static object GenericMapping(object fromObject, object ToObject)
		{
			CopyProperties(fromObject, ToObject, new List<string>());
            return ToObject;
		}
		
		public static T GenericMapping<T>(object fromObject)
		{
			// T needs a public parameterless constructor; otherwise CreateInstance throws before
			// any copying.
			T toObject = Activator.CreateInstance<T>();			
			CopyProperties(fromObject, toObject, new List<string>());
            return toObject;
		}
        
        public static object GenericMappingWhithoutID(object fromObject, object ToObject)
		{
			var excludedProperties = new List<string>();
			// The exclusion uses the exact, case-sensitive name, so a property named ID or id is
			// still copied.
			excludedProperties.Add("Id");
            CopyProperties(fromObject, ToObject, excludedProperties);
            return ToObject;
		}

        public static List<Y> GenericMappingList<T, Y>(IEnumerable<T> lstFrom) where Y : new()
        {
            List<Y> Result = new List<Y>();
            // The parallel query is ordered so that the result keeps the input order.
            foreach (T item in lstFrom.AsParallel().AsOrdered())
            {                
                var item1 = new Y();
                item1 = Conversions.ToGenericParameter<Y>(GenericMapping(item, item1));
                Result.Add(item1);
            }

            return Result;
        }

        public static List<Y> GenericMappingList2<T, Y>(IEnumerable<T> lstFrom)
        {
            List<Y> Result = new List<Y>();
            foreach (T item in lstFrom.AsParallel().AsOrdered())
            {
                // Unlike GenericMappingList, Y has no new() constraint here, so a missing
                // parameterless constructor fails only at run time.
                var item1 =                     Activator.CreateInstance<Y>();
                item1 = Conversions.ToGenericParameter<Y>(GenericMapping(item, item1));
                Result.Add(item1);
            }

            return Result;
        }

		private static void CopyProperties(object fromObject, object ToObject, IEnumerable<string> excludedProperties)
        {
            // Strings are enumerable, so passing a string as the source also throws here; a null
            // source passes this test and fails on GetType.
            if (fromObject is System.Collections.IEnumerable | fromObject is System.Collections.ICollection)
            {
                throw new ArgumentException("CopyProperties no admite colecciones");
            }

            System.Reflection.PropertyInfo[] FromFields = fromObject.GetType().GetProperties();
            System.Reflection.PropertyInfo[] toFields = ToObject.GetType().GetProperties();
            if (FromFields == null)
            {
                throw new Exception("Generic Mapping: FromFields is null");
            }
            if (toFields == null)
            {
                throw new Exception("Generic Mapping: toFields is null");
            }

			// For each copyable source property, the first copyable target property with the same
			// name, ignoring case, receives the value. SetValue throws if the types differ, for
			// example an int source into a DateTime target.
			foreach (var FromField in FromFields.Where(p => p.PropertyType.IsPrimitive || MapeableTypes.Contains(p.PropertyType) || p.PropertyType.IsEnum))
			{
				if (!excludedProperties.Contains(Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(FromField, null, "Name", new object[] {}, null, null, null))))
				{
					foreach (var ToField in toFields.Where(p => p.PropertyType.IsPrimitive || MapeableTypes.Contains(p.PropertyType) || p.PropertyType.IsEnum))
					{
						if (!excludedProperties.Contains(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateGet(ToField, null, "Name", new object[] {}, null, null, null))))
						{
							if (FromField.Name.ToUpperInvariant() == ToField.Name.ToUpperInvariant())
							{
								ToField.SetValue(ToObject, FromField.GetValue(fromObject, null), null);
								break;
							}
						}						
					}
				}
			}
		}
    }
}
