/*
 * Provides a lazily created shared helper that names the calling method for trace prefixes, turns
 * one hexadecimal character into its value, and converts a failed filter load into a traced
 * exception.
 */
using System;
using System.Diagnostics;

namespace MellaLix.DESConverter
{
    public class VideoConverterUtility
    {
        static VideoConverterUtility utility = null;
        public static VideoConverterUtility Instance()
        {
            if (utility == null)
            {
                utility = new VideoConverterUtility();
            }
            return utility;
        }

        protected VideoConverterUtility()
        {
        }

        // Get the name of methed that is invoking another method
        unsafe public String GetMethodInvokerName()
        {
            // To get the name of methed that is invoking another method
            // StackTrace obj has methods whose names start with Get is easy to find
            StackTrace st = new StackTrace();
            // Frame 0 is GetMethodInvokerName itself, so frame 1 is its caller. When called from
            // Dispose, the result is "Dispose:".
            StackFrame sf = st.GetFrame(1);
            System.Reflection.MethodBase invokingMethod = sf.GetMethod();

            return String.Format("{0}:", invokingMethod.Name);
        }

        unsafe public int GetDigit(sbyte* lpstr)
        {

            // Only the first byte is read. For example, '7' gives 7, 'c' gives 12 and 'F' gives
            // 15; any other byte, such as 'g' or a terminating zero, gives 0, the same as '0'.
            sbyte ch = *lpstr;
            if( ch >= '0' && ch <= '9')
            {
                return ch - '0';
            }
            else if( ch >='a' && ch <= 'f')
            {
                return ch - 'a' + 10;
            }
            else if( ch >= 'A' && ch <= 'F' )
            {
                return ch - 'A' + 10;
            }

            return 0;
        }

        public void LogAddFilterError(int hr, String componentName, String errMsg, String methodName)
        {
	        // The method always throws. For this one code it throws MissingComponentException
	        // carrying componentName; for any other hr it throws VideoConverterException with hr
	        // and errMsg, so callers never get control back.
	        if( hr == unchecked((int)0x80040216))
	        {
		        Trace.WriteLine(String.Format("{0} Could not find '{1}' filter", methodName, componentName));
		        throw new MissingComponentException(unchecked((int)0x80040216), String.Format("Could not find '{0}' filter", componentName), componentName);
	        }
	        else
	        {
		        Trace.WriteLine(String.Format("{0}: Could not load '{1}' filter", methodName, componentName));
		        throw new VideoConverterException(hr, errMsg);
	        }
        }
    }
}
