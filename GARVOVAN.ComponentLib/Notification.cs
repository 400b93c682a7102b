/*
 * Shows OK-only message boxes with fixed texts under the shared MESSAGE_TITLE, which Confirmation
 * also reads. Every public method passes its text and icon to p_ShowMessage, and nothing is
 * returned. Most use the Asterisk icon, while both FillRequired overloads, NotAuthorized and
 * DataNotFound use Exclamation.
 */
using System;
using System.Windows.Forms;

namespace GARVOVAN.ComponentLib
{
    public class Notification
    {
        /// <summary>
        /// Public, unlike the other constants, because Confirmation titles its boxes with it.
        /// </summary>
        public const string MESSAGE_TITLE = "GARVOVAN";
        private const string MESSAGE_SAVED = "Data has been saved.";
        private const string MESSAGE_UPDATED = "Data has been updated.";
        private const string MESSAGE_DELETED = "Data has been deleted.";
        private const string MESSAGE_FILL_REQUIRED = "Please fill in.";
        private const string MESSAGE_ALREADY_EXIST = "The record already exists.";
        private const string MESSAGE_EMPTY_DATA = "Data is empty! Please create a new one before proceed.";
        private const string MESSAGE_UNDER_CONSTRUCTION = "Under construction!";
        private const string MESSAGE_NO_DATA = "No data in rows! Please create a new one before proceed.";
        private const string MESSAGE_YOU_ARE_NOT_AUTHORIZED = "You are not authorized.";
        private const string MESSAGE_DATA_NOT_FOUND = "Data not found.";

        public static void DataSaved()
        {
            p_ShowMessage(MESSAGE_SAVED, MessageBoxIcon.Asterisk);
        }

        public static void DataUpdated()
        {
            p_ShowMessage(MESSAGE_UPDATED, MessageBoxIcon.Asterisk);
        }

        public static void DataDeleted()
        {
            p_ShowMessage(MESSAGE_DELETED, MessageBoxIcon.Asterisk);
        }

        public static void FillRequired()
        {
            p_ShowMessage(MESSAGE_FILL_REQUIRED, MessageBoxIcon.Exclamation);
        }

        public static void FillRequired(string strMandatoryName)
        {
            // Builds the text from the fixed prompt and a field name. For example, "&Name " first
            // gives "Please fill in " + "Name" after Trim, and then "Please fill in Name." once
            // every ampersand is removed. A null name throws at Trim.
            string strMessage = MESSAGE_FILL_REQUIRED.Replace(".", " ");
            strMessage += strMandatoryName.Trim() + ".";
            strMessage = strMessage.Replace("&", "");

            p_ShowMessage(strMessage, MessageBoxIcon.Exclamation);
        }

        public static void AlreadyExist()
        {
            p_ShowMessage(MESSAGE_ALREADY_EXIST, MessageBoxIcon.Asterisk);
        }

        public static void EmptyData()
        {
            p_ShowMessage(MESSAGE_EMPTY_DATA, MessageBoxIcon.Asterisk);
        }

        public static void UnderConstruction()
        {
            p_ShowMessage(MESSAGE_UNDER_CONSTRUCTION, MessageBoxIcon.Asterisk);
        }

        public static void NoData()
        {
            p_ShowMessage(MESSAGE_NO_DATA, MessageBoxIcon.Asterisk);
        }

        public static void NotAuthorized()
        {
            p_ShowMessage(MESSAGE_YOU_ARE_NOT_AUTHORIZED, MessageBoxIcon.Exclamation);
        }

        public static void DataNotFound()
        {
            p_ShowMessage(MESSAGE_DATA_NOT_FOUND, MessageBoxIcon.Exclamation);
        }

        /// <summary>
        /// Defaults to the Asterisk icon; use the other overload for a different icon.
        /// </summary>
        public static void ShowMessage(string strMessage)
        {
            p_ShowMessage(strMessage, MessageBoxIcon.Asterisk);
        }

        public static void ShowMessage(string strMessage, MessageBoxIcon msgIcon)
        {
            p_ShowMessage(strMessage, msgIcon);
        }

        /// <summary>
        /// The result of Show is discarded because an OK-only box offers no choice.
        /// </summary>
        private static void p_ShowMessage(string strMessage, MessageBoxIcon objIcon)
        {
            MessageBox.Show(strMessage, MESSAGE_TITLE, MessageBoxButtons.OK, objIcon);
        }
    }
}
