/*
 * Turns presses on a phone-style keypad into text characters by multi-tap entry, and keeps a
 * registry of open forms that can be closed in bulk. GetKeyCharacter is the entry point. Pressing
 * the same key again while a cycle is active steps to the next character through GetCycleChar (or
 * GetCycleSymbol for '1'); any other press picks the key's first character. GetCasedCharacter
 * applies the one-shot shift or the caps lock. All state is static and shared: lastKeyPressed,
 * LastCharOuptut and isKeyPressCycling describe the current cycle, and a thread-pool timer clears
 * it one period after the last press. The form helpers close forms in OpenForms and rebuild it
 * from the survivors, keyed by form Name.
 */
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.Windows.Forms;

using PCconfigToolApp.UI;
using PCconfigToolApp.UI.Base;

namespace PCconfigToolApp
{
    internal static class KeypadMgr
    {
        /// <summary>
        /// Compared by reference in CloseAllFormsExceptMainForms so that this form stays open; it
        /// is assigned outside this class.
        /// </summary>
        internal static PCconfigToolBaseForm mainForm;
		
        private static bool isShiftEnabled = false;
        private static bool isCapsLockEnabled = false;
        /// <summary>
        /// Holds the character GetKeyCharacter last returned, which the cycle methods compare
        /// against to pick the next character; the timer resets it to '\0', which matches no cycle
        /// case.
        /// </summary>
        internal static char LastCharOuptut = '\0';

        internal static bool IsShiftEnabled { get { return isShiftEnabled; } }
        internal static bool IsCapsLockEnabled { get { return isCapsLockEnabled; } }
        internal static bool IsKeyCycling { get { return isKeyPressCycling; } }
        
        /// <summary>
        /// True only while one of the close methods is closing forms and rebuilding OpenForms.
        /// </summary>
        internal static bool IsHomeKeyProcessing = false;

		internal static Dictionary<string, PCconfigToolBaseForm> OpenForms = new Dictionary<string, PCconfigToolBaseForm>();
        internal static Dictionary<string, PCconfigToolBaseForm> FormsToKeepOpen = new Dictionary<string, PCconfigToolBaseForm>();

        /// <summary>
        /// Reads true if either shift or caps lock is on; setting it writes both flags, so
        /// assigning false also clears a pending shift.
        /// </summary>
        internal static bool IsCapsEnabled 
        { 
            get 
            { 
                return isCapsLockEnabled || isShiftEnabled; 
            }
            set 
            { 
                isCapsLockEnabled = value; 
                isShiftEnabled = value; 
            } 
        }
        internal static char LastKeyPressed { get { return lastKeyPressed; } }
        /// <summary>
        /// Only stores the value; the timer picks up the new period the next time GetKeyCharacter
        /// restarts it.
        /// </summary>
        internal static int KeyPressCyclePeriod
        {
            get { return lastKeyPressTimerPeriod; }
            set
            {
                lastKeyPressTimerPeriod = value;
            }
        }
        
        /// <summary>
        /// Forms are matched by Name, so another form sharing thisform's Name also stays open but
        /// is dropped from OpenForms, as are already disposed forms. Afterwards the dictionary
        /// holds only thisform.
        /// </summary>
        internal static void CloseAllOpenFormsExceptThis(PCconfigToolBaseForm thisform)
        {
            IsHomeKeyProcessing = true;

            foreach (PCconfigToolBaseForm form in OpenForms.Values)
            {
                if((!form.IsDisposed) && (form.Name != thisform.Name))
                {
                    form.Close();            
                }
            }
            OpenForms.Clear();
            OpenForms.Add(thisform.Name, thisform);

            IsHomeKeyProcessing = false;
        }   

        /// <summary>
        /// Keeps mainForm (by reference) and forms named ProjectMainForm or ProjectListForm, plus
        /// any already disposed entry, since those fall into the else branch; every other form is
        /// closed.
        /// </summary>
        internal static void CloseAllFormsExceptMainForms()
        {
            IsHomeKeyProcessing = true;

            List<PCconfigToolBaseForm> remainingForms = new List<PCconfigToolBaseForm>();
            foreach (PCconfigToolBaseForm form in OpenForms.Values)
            {
                if ((!form.IsDisposed) && (form != mainForm)  && (form.Name != "ProjectMainForm") && (form.Name != "ProjectListForm"))
                {
                    form.Close();
                }
                else
                {
                    remainingForms.Add(form);
                }
            }
            // Rebuilt keyed by each form's Name; Dictionary.Add throws ArgumentException if two
            // kept forms share a Name.
            OpenForms.Clear();
            foreach (PCconfigToolBaseForm remainingForm in remainingForms)
            {
                OpenForms.Add(remainingForm.Name, remainingForm);
            }
            IsHomeKeyProcessing = false;
        } 


        /// <summary>
        /// With no shift or caps, pressing '2' four times within the period gives 'a', 'b', 'c',
        /// '2', and a fifth press gives 'a' again; '0' alternates space and '0'. With numericOnly
        /// every key returns itself, except a repeated '1', which cycles '1', '.', '-', '@'.
        /// </summary>
        internal static char GetKeyCharacter(char keyPressed, bool numericOnly)
        {
            char outChar = keyPressed;

            // A cycle continues only when the timer has not elapsed since the last press and the
            // same key is pressed again; a different key starts fresh.
            if (isKeyPressCycling && (keyPressed == lastKeyPressed))
            {
                if (numericOnly)
                {
                    if (keyPressed == '1')
                    {
                        outChar = GetCycleSymbol();
                    }
                    else
                    {
                        outChar = keyPressed;
                    }
                }
                else
                {
                    // GetCycleChar already applies casing, and this outer call leaves its result
                    // unchanged: letters stay uppercase under shift or caps and stay lowercase
                    // otherwise, and the shift-ending branch needs a different key.
                    outChar = GetCasedCharacter(keyPressed, GetCycleChar(keyPressed));
                }
            }
            else
            {
                if (numericOnly)
                {
                    outChar = keyPressed;
                }
                else
                {
                    // First-press mapping: '0' gives a space, '1' gives '1', and '2' to '9' give
                    // the first letter of their group. Keys not listed, such as '\r', are returned
                    // unchanged.
                    switch (keyPressed)
                    {
                        case '0':
                            outChar = ' ';
                            break;
                        case '1':
                            outChar = '1';
                            break;
                        case '2':
                            outChar = GetCasedCharacter(keyPressed, 'a');
                            break;
                        case '3':
                            outChar = GetCasedCharacter(keyPressed, 'd');
                            break;
                        case '4':
                            outChar = GetCasedCharacter(keyPressed, 'g');
                            break;
                        case '5':
                            outChar = GetCasedCharacter(keyPressed, 'j');
                            break;
                        case '6':
                            outChar = GetCasedCharacter(keyPressed, 'm');
                            break;
                        case '7':
                            outChar = GetCasedCharacter(keyPressed, 'p');
                            break;
                        case '8':
                            outChar = GetCasedCharacter(keyPressed, 't');
                            break;
                        case '9':
                            outChar = GetCasedCharacter(keyPressed, 'w');
                            break;
                        // Toggles a one-shot shift: if shift or caps lock is on, both are cleared,
                        // otherwise shift is set. '&' itself is returned, and a quick second '&'
                        // goes through GetCycleChar, which switches to caps lock.
                        case '&':
                            if (isCapsLockEnabled || isShiftEnabled)
                            {
                                isCapsLockEnabled = false;
                                isShiftEnabled = false;
                            }
                            else
                            {
                                isShiftEnabled = true;
                            }
                            break;
                    }
                }
            }
            // A due time of 0 makes the callback run at once and then every period. Restarting it
            // therefore clears any old cycle state immediately, and the new cycle ends one period
            // after this press (750 ms by default).
            lastKeyPressTimer.Change(0, lastKeyPressTimerPeriod);
            // Gives the immediate callback a chance to run before the flags below are set; if it
            // ran afterwards it would clear the new cycle state.
            System.Threading.Thread.Sleep(1);
            isKeyPressCycling = true;
            LastCharOuptut = outChar;
            lastKeyPressed = keyPressed;

            return outChar;
        }

        /// <summary>
        /// With shift on, a letter key different from the previous letter key ends the shift and
        /// returns character as given, so shift, '2', '3' yields 'A' then 'd'; repeated presses of
        /// one key stay uppercase. Caps lock uppercases, and with neither flag set uppercase
        /// letters are lowered. Non-letters pass through.
        /// </summary>
        internal static char GetCasedCharacter(char keyPressed, char character)
        {
            if (isShiftEnabled)
            {
                // lastKeyPressed still holds the previous key here, because GetKeyCharacter
                // updates it only after this call returns.
                if (IsCharacterKey(lastKeyPressed) && (keyPressed != lastKeyPressed))
                {
                    isShiftEnabled = false;
                }
                else if (IsLowerAlphaCharacter(character))
                {
                    // ASCII upper and lower case letters differ by 32, e.g. 'a' (97) becomes 'A'
                    // (65).
                    character -= (char)32;
                }
            }
            else if (isCapsLockEnabled)
            {
                if (IsLowerAlphaCharacter(character))
                {
                    character -= (char)32;
                }
            }
            else if (IsUpperAlphaCharacter(character))
            {
                character += (char)32;
            }

            return character;
        }

        /// <summary>
        /// Only '2' to '9' carry letters, so '0', '1' and '&amp;' never end a shift here.
        /// </summary>
        internal static bool IsCharacterKey(char character)
        {
            return ((character >= '2') && (character <= '9')) ? true : false;
        }

        internal static bool IsLowerAlphaCharacter(char character)
        {
            return ((character >= 'a') && (character <= 'z')) ? true : false;
        }
        internal static bool IsUpperAlphaCharacter(char character)
        {
            return ((character >= 'A') && (character <= 'Z')) ? true : false;
        }

        /// <summary>
        /// Picks the character after LastCharOuptut in the key's group. When the last output is the
        /// group's final letter, or anything unmatched, the key's digit is returned, so '7' runs p,
        /// q, r, s, 7 and '9' runs w, x, y, z, 9.
        /// </summary>
        internal static char GetCycleChar(char keyPressed)
        {
            char outChar = keyPressed;
            switch (keyPressed)
            {
                // Space is the first output of '0', so a repeat gives '0' and the next repeat
                // gives space again.
                case '0':
                    if (LastCharOuptut == '0')
                    {
                        outChar = ' ';
                    }
                    else
                    {
                        outChar = '0';
                    }
                    break;
                case '1':
                    outChar = GetCycleSymbol();
                    break;
                case '2':
                    if (LastCharOuptut == '2')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'a');
                    }
                    else if (LastCharOuptut == 'a' || LastCharOuptut == 'A')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'b');
                    }
                    else if (LastCharOuptut == 'b' || LastCharOuptut == 'B')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'c');
                    }
                    break;
                case '3':
                    if (LastCharOuptut == '3')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'd');
                    }
                    else if (LastCharOuptut == 'd' || LastCharOuptut == 'D')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'e');
                    }
                    else if (LastCharOuptut == 'e' || LastCharOuptut == 'E')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'f');
                    }
                    break;
                case '4':
                    if (LastCharOuptut == '4')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'g');
                    }
                    else if (LastCharOuptut == 'g' || LastCharOuptut == 'G')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'h');
                    }
                    else if (LastCharOuptut == 'h' || LastCharOuptut == 'H')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'i');
                    }
                    break;
                case '5':
                    if (LastCharOuptut == '5')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'j');
                    }
                    else if (LastCharOuptut == 'j' || LastCharOuptut == 'J')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'k');
                    }
                    else if (LastCharOuptut == 'k' || LastCharOuptut == 'K')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'l');
                    }
                    break;
                case '6':
                    if (LastCharOuptut == '6')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'm');
                    }
                    else if (LastCharOuptut == 'm' || LastCharOuptut == 'M')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'n');
                    }
                    else if (LastCharOuptut == 'n' || LastCharOuptut == 'N')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'o');
                    }
                    break;
                case '7':
                    if (LastCharOuptut == '7')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'p');
                    }
                    else if (LastCharOuptut == 'p' || LastCharOuptut == 'P')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'q');
                    }
                    else if (LastCharOuptut == 'q' || LastCharOuptut == 'Q')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'r');
                    }
                    else if (LastCharOuptut == 'r' || LastCharOuptut == 'R')
                    {
                        outChar = GetCasedCharacter(keyPressed, 's');
                    }
                    break;
                case '8':
                    if (LastCharOuptut == '8')
                    {
                        outChar = GetCasedCharacter(keyPressed, 't');
                    }
                    else if (LastCharOuptut == 't' || LastCharOuptut == 'T')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'u');
                    }
                    else if (LastCharOuptut == 'u' || LastCharOuptut == 'U')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'v');
                    }
                    break;
                case '9':
                    if (LastCharOuptut == '9')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'w');
                    }
                    else if (LastCharOuptut == 'w' || LastCharOuptut == 'W')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'x');
                    }
                    else if (LastCharOuptut == 'x' || LastCharOuptut == 'X')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'y');
                    }
                    else if (LastCharOuptut == 'y' || LastCharOuptut == 'Y')
                    {
                        outChar = GetCasedCharacter(keyPressed, 'z');
                    }
                    break;
                // A repeated '\r' within a cycle yields '\0'.
                case '\r':
                    outChar = '\0';
                    break;
                // A second '&' within the period turns caps lock on and clears shift, or turns
                // caps lock off if it was already on; '&' is returned.
                case '&':
                    if (isCapsLockEnabled)
                    {
                        isCapsLockEnabled = false;
                    }
                    else
                    {
                        isShiftEnabled = false;
                        isCapsLockEnabled = true;
                    }
                    break;
            }
            return outChar;
        }

        /// <summary>
        /// Removes the selected range and inserts the character at its start: "hello", 1, 3, 'X'
        /// gives "hXo", and a length of 0 is a plain insert. string.Remove throws
        /// ArgumentOutOfRangeException when the range lies outside text.
        /// </summary>
        internal static string ReplaceSelectionWithChar(string text, int selectionStart, int selectionLength, char replacementChar)
        {
            text = text.Remove(selectionStart, selectionLength);
            text = text.Insert(selectionStart, replacementChar.ToString());
            return text;
        }

        /// <summary>
        /// Steps '1' to '.' to '-' to '@'; anything else, including '@', restarts at '1'.
        /// </summary>
        internal static char GetCycleSymbol()
        {
            char outChar = '1';            
            if (LastCharOuptut == '1')
            {
                outChar = '.';
            }
            else if (LastCharOuptut == '.')
            {
                outChar = '-';
            }
            else if (LastCharOuptut == '-')
            {
                outChar = '@';
            }
            else
            {
                outChar = '1';
            }

            return outChar;
        }

        private static char lastKeyPressed = '\0';
        private static bool isKeyPressCycling = false;

        /// <summary>
        /// In milliseconds, as System.Threading.Timer expects.
        /// </summary>
        private static int lastKeyPressTimerPeriod = 750;
        private static System.Threading.Timer lastKeyPressTimer;

        /// <summary>
        /// Runs on a thread-pool thread. Clearing both fields ends the cycle, so the next press of
        /// any key takes the first-press path.
        /// </summary>
        private static void LastKeyPressTimerElapsed(object state)
        {
            isKeyPressCycling = false;
            LastCharOuptut = '\0';
        }

        /// <summary>
        /// The timer starts at once with the default period, so the callback fires repeatedly even
        /// before the first key press.
        /// </summary>
        static KeypadMgr()
        {
            lastKeyPressTimer = new System.Threading.Timer(LastKeyPressTimerElapsed, null, 0, lastKeyPressTimerPeriod);
        }
    }
}
