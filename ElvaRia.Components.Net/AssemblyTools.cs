/*
 * Loads an assembly from a file path and turns any load failure into a false or null result
 * instead of an exception.
 */
using System;
using System.Reflection;

namespace ElvaRia.Components.Net
{
    public class AssemblyTools
    {
        public static Boolean DoesAssemblyExist(String path)
        {
            try
            {
                // The loaded assembly is discarded; reaching the next line is the only answer
                // needed.
                Assembly.LoadFile(path);
                return true;
            }
            catch (Exception)
            {
                return false;
            }            
        }

        public static Assembly GetAssembly(String path)
        {
            Assembly retVal = null;

            try
            {
                retVal = Assembly.LoadFrom(path);
            }
            catch (Exception)
            { 
            }

            return retVal;
        }
    }
}
