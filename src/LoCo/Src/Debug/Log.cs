/*
 * Appends timestamped, type-marked entries and byte matrices to a text file in a Logs folder under
 * the working directory. The file is named once per process from the start time. Every writing
 * method returns at once while the enable flag is off, and the static constructor switches it on.
 * Each write opens the file for appending and closes it again, and exceptions go to Error.txt
 * instead of propagating. Matrix methods log a header through Add and then one indented line per
 * row, and the YCbCr and RGB variants log three channel matrices.
 */
using System;
using System.Collections.Generic;
using System.IO;
using LoCo.Src.FileManagement.Help;
using System.Drawing;
using LoCo.Src.FileManagement.Help.JPG;

namespace LoCo.Src.Debug
{
    public static class Log
    {
        private static string fileName;
        /// <summary>
        /// Starts false and changes only through Enable.
        /// </summary>
        public static bool enable { get; private set; }
        private static string indentation;

        #region methods


        /// <summary>
        /// The file name takes local time to the second, so runs started in the same second append
        /// to one file.
        /// </summary>
        static Log()
        {
            indentation = "\t\t\t\t\t\t";
            fileName = "Logs\\Log " + DateTime.Now.ToString("yyyy-MM-dd_HHmmss")+".txt";
            Log.Add("Log Created", MSG_TYPE.message);
            Enable();
        }


        /// <summary>
        /// Add runs before the flag changes, so the notice is written only if logging was already
        /// on.
        /// </summary>
        public static bool Enable(bool enableLogs = true)
        {
            Log.Add("Logs are " + (enableLogs ? "enabled" : "disabled"), MSG_TYPE.alert);
            enable = enableLogs;
            return enable;
        }

        public static void Add(String message, MSG_TYPE msgType = MSG_TYPE.message)
        {
            if (!enable)
                return;

            try
            {
                
                if (!Directory.Exists("Logs"))
                    Directory.CreateDirectory("Logs");

                StreamWriter file = new StreamWriter(fileName,true);
                String msg = "[" + DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss.fff") + "]\t";
                String msgtype;
                switch (msgType)
                {
                    case MSG_TYPE.message:
                        msgtype = "\t\t";
                        break;
                    case MSG_TYPE.alert:
                        msgtype = " !!!\t\t";
                        break;
                    case MSG_TYPE.error:
                        msgtype = "Error\t\t";
                        break;
                    default:
                        msgtype = "\t\t";
                        break;
                }

                // An empty message makes ReadLine return null, which leaves only the timestamp and
                // marker on the first line; later lines get the indentation instead of a
                // timestamp.
                StringReader reader = new StringReader(message);

                string line = reader.ReadLine();
                message = msg + msgtype + line;
                file.WriteLine(message);

                while ((line = reader.ReadLine()) != null)
                {
                    message = indentation + line;
                    file.WriteLine(message);
                }

                file.Close();
            }
            catch (Exception e)
            {
                // The exception text is appended to Error.txt in the working directory and is not
                // rethrown.
                StreamWriter file = new StreamWriter("Error.txt", true);
                file.WriteLine(e.ToString());
                file.Close();
            }

        }

        /// <summary>
        /// Logs the header through Add, then height rows of width values read row-major, so width 3
        /// puts row 1, column 2 at list[5]. A list with fewer than width times height items makes
        /// the index throw, and the rows already written stay in the file.
        /// </summary>
        public static void AddMatrix2D(String message, List<byte> list,int width,int height, MSG_TYPE msgType = MSG_TYPE.message)
        {
            if (!enable)
                return;

            Log.Add(message,msgType);

            try
            {

                if (!Directory.Exists("Logs"))
                    Directory.CreateDirectory("Logs");

                // using closes the file also when the list is too short.
                using (StreamWriter file = new StreamWriter(fileName, true))
                {
                    for(int j = 0; j < height; j++)
                    {
                        string tmp = indentation;
                        for (int i = 0; i < width; i++)
                        {
                            // Each value is left-aligned in three characters and followed by two
                            // spaces, so every column is five characters wide.
                            tmp += String.Format("{0,-3}", list[i + j * width].ToString())+"  ";
                        }
                        file.WriteLine(tmp);
                    }
                }
            }
            catch (Exception e)
            {
                StreamWriter file = new StreamWriter("Error.txt", true);
                file.WriteLine(e.ToString());
                file.Close();
            }
        }

        /// <summary>
        /// All three channel lists are logged with the same width and height.
        /// </summary>
        public static void AddMatrix2D_YCbCr(String message, List<YCbCr_pixel> list, int width, int height, MSG_TYPE msgType = MSG_TYPE.message)
        {
            if (!enable)
                return;

            Log.AddMatrix2D(message + " - Y", HelpFunctions.GetByteFromYCbCrLists(list, HelpFunctions.YCbCr_type.Y), width, height, MSG_TYPE.message);
            Log.AddMatrix2D(message + " - Cb", HelpFunctions.GetByteFromYCbCrLists(list, HelpFunctions.YCbCr_type.Cb), width, height, MSG_TYPE.message);
            Log.AddMatrix2D(message + " - Cr", HelpFunctions.GetByteFromYCbCrLists(list, HelpFunctions.YCbCr_type.Cr), width, height, MSG_TYPE.message);

        }

        /// <summary>
        /// Cb and Cr use size_CbCr rather than size_Y, so chroma planes are logged at their own
        /// dimensions.
        /// </summary>
        public static void AddMatrix2D_YCbCr(String message, JPG_Data data, MSG_TYPE msgType = MSG_TYPE.message)
        {
            if (!enable)
                return;

            Log.AddMatrix2D(message + " - Y", data.Y, data.size_Y.width, data.size_Y.height, MSG_TYPE.message);
            Log.AddMatrix2D(message + " - Cb", data.Cb, data.size_CbCr.width, data.size_CbCr.height, MSG_TYPE.message);
            Log.AddMatrix2D(message + " - Cr", data.Cr, data.size_CbCr.width, data.size_CbCr.height, MSG_TYPE.message);
        }

        /// <summary>
        /// width and height come from the caller, not from the bitmap.
        /// </summary>
        public static void AddMatrix2D_RGB(String message, Bitmap bitmap,int width,int height, MSG_TYPE msgType = MSG_TYPE.message)
        {
            if (!enable)
                return;

            Log.AddMatrix2D(message + " - R", HelpFunctions.GetByteFromRGBLists(bitmap, HelpFunctions.RGBA_type.R), width, height, MSG_TYPE.message);
            Log.AddMatrix2D(message + " - G", HelpFunctions.GetByteFromRGBLists(bitmap, HelpFunctions.RGBA_type.G), width, height, MSG_TYPE.message);
            Log.AddMatrix2D(message + " - B", HelpFunctions.GetByteFromRGBLists(bitmap, HelpFunctions.RGBA_type.B), width, height, MSG_TYPE.message);

        }

        #endregion

        #region enums

        /// <summary>
        /// Picks the marker after the timestamp in Add: none for message, ' !!!' for alert, 'Error'
        /// for error.
        /// </summary>
        public enum MSG_TYPE
        {
            message,
            alert,
            error
        }

        #endregion 
    }
}
