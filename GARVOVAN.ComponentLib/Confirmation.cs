/*
 * Shows Yes/No question boxes asking the user to confirm saving or deleting, and hands the user's
 * DialogResult back to the caller. Every method except Delete(string) goes through p_Confirmation,
 * so those boxes share the title from Notification.MESSAGE_TITLE.
 */
using System;
using System.Windows.Forms;

namespace GARVOVAN.ComponentLib
{
    public class Confirmation
    {
        private const string MESSAGE_CONFIRM_DELETION = "Do you want to delete?";
        private const string MESSAGE_CONFIRM_SAVING = "Do you want to save?";
        private static DialogResult p_Confirmation(String strMessage, MessageBoxDefaultButton defaultButton)
        {
            DialogResult dr = MessageBox.Show(strMessage, Notification.MESSAGE_TITLE,
                                                MessageBoxButtons.YesNo, MessageBoxIcon.Question, defaultButton);

            return dr;
        }

        public static DialogResult Save()
        {
            return p_Confirmation(MESSAGE_CONFIRM_SAVING, MessageBoxDefaultButton.Button1);
        }

        public static DialogResult Delete()
        {
            // Button2 is No, so pressing Enter on a delete prompt declines the deletion, while
            // Save defaults to Yes.
            return p_Confirmation(MESSAGE_CONFIRM_DELETION, MessageBoxDefaultButton.Button2);
        }

        public static DialogResult Delete(string strTitle)
        {
            DialogResult dr;
            // Calls MessageBox directly rather than p_Confirmation so the caller's title replaces
            // the shared one. The text, buttons and default answer of No match Delete().
            dr = MessageBox.Show(MESSAGE_CONFIRM_DELETION, strTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
            return dr;
        }

        public static DialogResult ShowMessage(string strMessage, MessageBoxDefaultButton defaultButton)
        {
            return p_Confirmation(strMessage, defaultButton);
        }
    }
}
