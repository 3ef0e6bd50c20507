/*
 * Signs a user in to Facebook chat by fetching web pages and posting forms, then keeps the session
 * running and turns server results into events. Login starts a background thread running
 * WorkingThread, which calls BeginLogin, GetPostFormID, GetProfile, SetStatus and a first contact
 * load, tries each step at most twice, and reports every outcome through LogInProgress. After a
 * complete sign-in it starts a second background thread for the message check loop, while the
 * first thread reloads contacts on a timer and the profile on every fifth reload. Both loops stop
 * on their cancel flags, which Logout sets, or after repeated failures, and then raise LoggedOut.
 * The other public methods queue one-off requests on the thread pool and report results only
 * through events.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Web;
using System.IO;
using FacebookChat.Messages;

namespace FacebookChat
{
    public class FacebookChat
    {
        // All session cookies
        internal static FacebookCookies Cookies = new FacebookCookies();

        /// <summary>
        /// Result of BeginLogin. WorkingThread maps each value to the ELogInProgress value of the
        /// same meaning, and only PasswordAccepted lets sign-in continue.
        /// </summary>
        private enum LoginResult
        {
            PasswordInvalid,
            LogInExceeded,
            Maintenance,
            Unknown,
            PasswordAccepted
        }

        /// <summary>
        /// Result of GetPostFormID. WorkingThread retries UnknownError once, ends sign-in on
        /// Maintenance, and continues on Succeeded.
        /// </summary>
        private enum PostFormIDResult
        {
            UnknownError,
            Maintenance,
            Succeeded
        }

        /// <summary>
        /// Contacts and Messages both receive this instance, which is how they reach the Raise
        /// methods below.
        /// </summary>
        public readonly FacebookContacts Contacts;
        public readonly FacebookMessages Messages;
        public readonly FacebookUser User = new FacebookUser();

        /// <summary>
        /// Only stores the credentials on User; no request is made until Login. BeginLogin
        /// URL-encodes them when it builds the login POST.
        /// </summary>
        public FacebookChat(string Email, string Password)
        {
            Contacts = new FacebookContacts(this);
            Messages = new FacebookMessages(this);
            User.Email = Email;
            User.Password = Password;
        }

        #region Events

        public delegate void LogInProgressHandler(ELogInProgress progress, ErrorMessages errors);
        private event LogInProgressHandler eLogInProgress;
        /// <summary>
        /// This event and those below wrap private backing events with explicit add/remove
        /// accessors. Subscribers are called on the background thread or pool thread that raises
        /// them, not on the thread that subscribed.
        /// </summary>
        public event LogInProgressHandler LogInProgress
        {
            add
            {
                eLogInProgress += value;
            }
            remove
            {
                eLogInProgress -= value;
            }
        }

        public delegate void MessageReceivedHandler(ReceivedMessage message);
        private event MessageReceivedHandler eMessageReceived;
        public event MessageReceivedHandler MessageReceived
        {
            add
            {
                eMessageReceived += value;
            }
            remove
            {
                eMessageReceived -= value;
            }
        }

        public delegate void ProfileUpdatedHandler();
        private event ProfileUpdatedHandler eProfileUpdated;
        public event ProfileUpdatedHandler ProfileUpdated
        {
            add
            {
                eProfileUpdated += value;
            }
            remove
            {
                eProfileUpdated -= value;
            }
        }

        public delegate void MessageFailedHandler(SendMessage message, EMessageFailedReason reason);
        private event MessageFailedHandler eMessageFailed;
        public event MessageFailedHandler MessageFailed
        {
            add
            {
                eMessageFailed += value;
            }
            remove
            {
                eMessageFailed -= value;
            }
        }

        public delegate void MessageSentHandler(SentMessage message);
        private event MessageSentHandler eMessageSent;
        public event MessageSentHandler MessageSent
        {
            add
            {
                eMessageSent += value;
            }
            remove
            {
                eMessageSent -= value;
            }
        }

        public delegate void TypingContactHandler(FacebookContact contact, bool typing);
        private event TypingContactHandler eTypingContact;
        public event TypingContactHandler TypingContact
        {
            add
            {
                eTypingContact += value;
            }
            remove
            {
                eTypingContact -= value;
            }
        }

        public delegate void LoggedOutHandler();
        private event LoggedOutHandler eLoggedOut;
        public event LoggedOutHandler LoggedOut
        {
            add
            {
                eLoggedOut += value;
            }
            remove
            {
                eLoggedOut -= value;
            }
        }

        public delegate void StatusMessageUpdateFailedHandler(StatusUpdate update);
        private event StatusMessageUpdateFailedHandler eStatusMessageUpdateFailed;
        public event StatusMessageUpdateFailedHandler StatusMessageUpdateFailed
        {
            add
            {
                eStatusMessageUpdateFailed += value;
            }
            remove
            {
                eStatusMessageUpdateFailed -= value;
            }
        }

        public delegate void StatusMessageUpdateSucceededHandler(StatusUpdate update);
        private event StatusMessageUpdateSucceededHandler eStatusMessageUpdateSucceeded;
        public event StatusMessageUpdateSucceededHandler StatusMessageUpdateSucceeded
        {
            add
            {
                eStatusMessageUpdateSucceeded += value;
            }
            remove
            {
                eStatusMessageUpdateSucceeded -= value;
            }
        }

        public delegate void ContactStatusChangeBeginHandler();
        private event ContactStatusChangeBeginHandler eContactStatusChangeBegin;
        public event ContactStatusChangeBeginHandler ContactStatusChangeBegin
        {
            add
            {
                eContactStatusChangeBegin += value;
            }
            remove
            {
                eContactStatusChangeBegin -= value;
            }
        }

        public delegate void ContactStatusChangeHandler(FacebookContact contact, FacebookStatus previousStatus);
        private event ContactStatusChangeHandler eContactStatusChange;
        public event ContactStatusChangeHandler ContactStatusChange
        {
            add
            {
                eContactStatusChange += value;
            }
            remove
            {
                eContactStatusChange -= value;
            }
        }

        public delegate void ContactStatusChangeFinishHandler();
        private event ContactStatusChangeFinishHandler eContactStatusChangeFinish;
        public event ContactStatusChangeFinishHandler ContactStatusChangeFinish
        {
            add
            {
                eContactStatusChangeFinish += value;
            }
            remove
            {
                eContactStatusChangeFinish -= value;
            }
        }

        public delegate void MessageHistoryReceivedHandler(FacebookContact contact, List<HistoryMessage> Messages);
        private event MessageHistoryReceivedHandler eMessageHistoryReceived;
        public event MessageHistoryReceivedHandler MessageHistoryReceived
        {
            add
            {
                eMessageHistoryReceived += value;
            }
            remove
            {
                eMessageHistoryReceived -= value;
            }
        }

        public delegate void ContactWallAvailableHandler(Int64 ID, string head, string body);
        private event ContactWallAvailableHandler eContactWallAvailable;
        public event ContactWallAvailableHandler ContactWallAvailable
        {
            add
            {
                eContactWallAvailable += value;
            }
            remove
            {
                eContactWallAvailable -= value;
            }
        }

        public delegate void ContactInfoAvailableHandler(Int64 ID, string head, string body);
        private event ContactInfoAvailableHandler eContactInfoAvailable;
        public event ContactInfoAvailableHandler ContactInfoAvailable
        {
            add
            {
                eContactInfoAvailable += value;
            }
            remove
            {
                eContactInfoAvailable -= value;
            }
        }

        #endregion

        /// <summary>
        /// The Raise methods up to RaiseContactStatusChangeFinish call their handlers directly, so
        /// an exception thrown by a subscriber propagates into the caller. The Raise methods from
        /// RaiseContactStatusChange on catch and discard it.
        /// </summary>
        internal void RaiseContactInfoAvailable(Int64 ID, string head, string body)
        {
            if (eContactInfoAvailable != null)
                eContactInfoAvailable(ID, head, body);
        }
        internal void RaiseContactWallAvailable(Int64 ID, string head, string body)
        {
            if (eContactWallAvailable != null)
                eContactWallAvailable(ID, head, body);
        }
        internal void RaiseMessageHistoryReceived(FacebookContact contact, List<HistoryMessage> Messages)
        {
            if (eMessageHistoryReceived != null)
                eMessageHistoryReceived(contact, Messages);
        }
        private void RaiseStatusMessageUpdateSucceeded(StatusUpdate update)
        {
            if (eStatusMessageUpdateSucceeded != null)
                eStatusMessageUpdateSucceeded(update);
        }
        private void RaiseStatusMessageUpdateFailed(StatusUpdate update)
        {
            if (eStatusMessageUpdateFailed != null)
                eStatusMessageUpdateFailed(update);
        }
        /// <summary>
        /// Clears Online before telling subscribers, so a LoggedOut handler already sees Online as
        /// false.
        /// </summary>
        private void RaiseLoggedOut()
        {
            _Online = false;
            if (eLoggedOut != null)
                eLoggedOut();
        }
        internal void RaiseContactStatusChangeBegin()
        {
            if (eContactStatusChangeBegin != null)
                eContactStatusChangeBegin();
        }
        internal void RaiseContactStatusChangeFinish()
        {
            if (eContactStatusChangeFinish != null)
                eContactStatusChangeFinish();
        }
        internal void RaiseContactStatusChange(FacebookContact contact, FacebookStatus previousStatus)
        {
            try
            {
                if (eContactStatusChange != null)
                    eContactStatusChange(contact, previousStatus);
            }
            catch
            {

            }
        }
        /// <summary>
        /// Copies the current ErrorMessage and ErrorMessageExtended into the event arguments.
        /// Callers must therefore set those fields before calling, as WorkingThread does for its
        /// "failed" messages.
        /// </summary>
        private void UpdateLogInProgress(ELogInProgress progress)
        {
            try
            {
                ErrorMessages em = new ErrorMessages()
                {
                    ErrorMessage = ErrorMessage,
                    ErrorMessageExtended = ErrorMessageExtended
                };
                if (eLogInProgress != null)
                    eLogInProgress(progress, em);
            }
            catch
            {

            }
        }
        private void RaiseProfileUpdated()
        {
            try
            {
                if (eProfileUpdated != null)
                    eProfileUpdated();
            }
            catch
            { }
        }
        internal void RaiseMessageReceived(ReceivedMessage message)
        {
            try
            {
                if (eMessageReceived != null)
                    eMessageReceived(message);
            }
            catch
            { }
        }
        /// <summary>
        /// A null contact is dropped without raising the event.
        /// </summary>
        internal void RaiseTypingContact(FacebookContact contact, bool typing)
        {
            try
            {
                if (eTypingContact != null && contact != null)
                    eTypingContact(contact, typing);
            }
            catch
            { }
        }
        internal void RaiseMessageFailed(SendMessage message, EMessageFailedReason reason)
        {
            try
            {
                if (eMessageFailed != null)
                    eMessageFailed(message, reason);
            }
            catch
            { }
        }
        internal void RaiseMessageSent(SentMessage message)
        {
            try
            {
                if (eMessageSent != null)
                    eMessageSent(message);
            }
            catch
            { }
        }

        /// <summary>
        /// Counted in one-second sleeps of the WorkingThread loop. With the default of 50, contacts
        /// reload about every 50 seconds. A value of 0 or less reloads them on every one-second
        /// tick.
        /// </summary>
        public int ContactLoadingInterval = 50;
        private Thread FacebookThread;
        private Thread MessageThread;
        /// <summary>
        /// Read by MessageWorkingThread on every pass. Login clears it and Logout sets it.
        /// </summary>
        internal bool CancelMessageCheck = false;
        /// <summary>
        /// True until the first successful GetProfile, so ProfileUpdated is not raised for the
        /// profile loaded during sign-in. Nothing resets it, so a later sign-in on the same
        /// instance does raise it.
        /// </summary>
        private bool _initialProfile = true;
        internal bool CancelFacebook = false;
        /// <summary>
        /// Set true only after a complete sign-in. RaiseLoggedOut and Logout set it back to false.
        /// </summary>
        private bool _Online = false;
        public bool Online
        {
            get
            {
                return _Online;
            }
        }
        /// <summary>
        /// Both error fields are overwritten by whichever request step ran last. Successful
        /// GetPostFormID and GetProfile calls set them to null.
        /// </summary>
        public string ErrorMessage;
        public string ErrorMessageExtended;
        public string JSONErrorMessage;
        /// <summary>
        /// Body of the message thread, driven by the MessageReturn value from Messages.
        /// KeepChecking polls again with MessageCheck. FindNewChannel reconnects without counting a
        /// failure, and CheckFailed reconnects while counting consecutive failures. Any other value
        /// ends the loop.
        /// </summary>
        private void MessageWorkingThread()
        {
            MessageReturn res = Messages.ReconnectMessageCheck();
            // Consecutive failed checks. Trace: the first CheckFailed result moves it from 0 to 1
            // and reconnects. After seven CheckFailed results in a row it is 6, which is over 5,
            // so the loop ends. A KeepChecking result resets it to 0.
            int CheckFailed = 0;
            while (true)
            {
                // Checked before each request, so Logout stops the loop only once the request in
                // progress has returned.
                if (CancelMessageCheck)
                    break;
                if (res == MessageReturn.CheckFailed)
                {
                    if (CheckFailed > 5)
                    {
                        break;
                    }
                    CheckFailed++;
                    res = Messages.ReconnectMessageCheck();
                    continue;
                }
                else if (res == MessageReturn.FindNewChannel)
                {
                    res = Messages.ReconnectMessageCheck();
                    continue;
                }
                else if (res == MessageReturn.KeepChecking)
                {
                    res = Messages.MessageCheck();
                    CheckFailed = 0;
                    continue;
                }
                break;
            }

            // Reached both on cancel and on giving up, so subscribers cannot tell the two apart.
            RaiseLoggedOut();
        }
        /// <summary>
        /// Body of the sign-in thread. The steps must run in this order, because SetStatus posts
        /// the post form ID and dtsg that GetPostFormID stores on User. Each step is tried twice,
        /// and a second failure sets ErrorMessage, reports LogInFailed and ends the thread without
        /// raising LoggedOut.
        /// </summary>
        private void WorkingThread()
        {
            LoginResult result = BeginLogin();
            if (result == LoginResult.Unknown) //try to repeat request
                result = BeginLogin();

            // Every failing case returns, so only PasswordAccepted falls through to the later
            // steps.
            switch (result)
            {
                case LoginResult.PasswordInvalid:
                    UpdateLogInProgress(ELogInProgress.PasswordInvalid);
                    return;
                case LoginResult.LogInExceeded:
                    UpdateLogInProgress(ELogInProgress.LogInExceeded);
                    return;
                case LoginResult.Maintenance:
                    UpdateLogInProgress(ELogInProgress.Maintenance);
                    return;
                case LoginResult.Unknown:
                    UpdateLogInProgress(ELogInProgress.UnknownError);
                    return;
                case LoginResult.PasswordAccepted:
                    UpdateLogInProgress(ELogInProgress.PasswordAccepted);
                    break;
                default:
                    UpdateLogInProgress(ELogInProgress.UnknownError);
                    return;
            }
            // Only UnknownError is retried. If the retry returns Maintenance, it is reported as
            // LogInFailed rather than Maintenance.
            switch (GetPostFormID())
            {
                case PostFormIDResult.UnknownError:
                    { // try again
                        if (GetPostFormID() != PostFormIDResult.Succeeded)
                        {
                            ErrorMessage = "Get post form ID failed.";
                            UpdateLogInProgress(ELogInProgress.LogInFailed);
                            return;
                        }
                    }
                    break;
                case PostFormIDResult.Maintenance:
                    UpdateLogInProgress(ELogInProgress.Maintenance);
                    return;
            }
            if (!GetProfile())
            {
                if (!GetProfile())
                {
                    ErrorMessage = "Get profile failed.";
                    UpdateLogInProgress(ELogInProgress.LogInFailed);
                    return;
                }
            }
            if (!SetStatus())
            {
                if (!SetStatus())
                {
                    ErrorMessage = "Set status failed.";
                    UpdateLogInProgress(ELogInProgress.LogInFailed);
                    return;
                }
            }
            // LoadingContacts is reported before the first contact load, which can take the
            // longest of the sign-in steps.
            UpdateLogInProgress(ELogInProgress.LoadingContacts);
            if (!Contacts.LoadContactsFromServer())
            {
                if (!Contacts.LoadContactsFromServer())
                {
                    ErrorMessage = "Get contacts failed.";
                    UpdateLogInProgress(ELogInProgress.LogInFailed);
                    return;
                }
            }
            // A Logout during sign-in ends the thread here, before it goes online.
            if (CancelFacebook)
            {
                RaiseLoggedOut();
                return;
            }
            _Online = true;
            UpdateLogInProgress(ELogInProgress.SignInComplete);

            // The message thread is started at most once per sign-in, and only after a complete
            // sign-in.
            if (MessageThread == null)
            {
                MessageThread = new Thread(MessageWorkingThread);
                MessageThread.IsBackground = true;
                MessageThread.Start();
            }
            // Seconds counted since the last contact reload.
            int SecondsToSleep = 0;
            // Consecutive failed contact reloads. Trace: after six failures in a row it is 6, so
            // at the start of the seventh reload cycle the check against 5 ends the loop and
            // raises LoggedOut.
            int ContactFetchFails = 0;
            // Counts reload cycles. Trace: it reaches 5 on the fifth, tenth and later multiples,
            // so with the default interval the profile is refetched about every 250 seconds. The
            // GetProfile result is ignored here.
            int ProfileFetchCounter = 0;

            while (true)
            {
                // The cancel check follows each one-second sleep, so Logout ends this loop within
                // about a second unless a request is in progress.
                Thread.Sleep(1000);
                if (CancelFacebook)
                    break;
                SecondsToSleep++;
                if (SecondsToSleep < ContactLoadingInterval)
                    continue;
                {
                    ProfileFetchCounter++;
                    if (ProfileFetchCounter >= 5)
                    {
                        ProfileFetchCounter = 0;
                        GetProfile();
                    }
                    if (ContactFetchFails > 5)
                        break;
                    if (!Contacts.LoadContactsFromServer())
                        ContactFetchFails++;
                    else
                        ContactFetchFails = 0;
                    SecondsToSleep = 0;
                }
            }

            RaiseLoggedOut();
        }

        /// <summary>
        /// Does nothing while FacebookThread is set, and only Logout clears it. This includes the
        /// case where sign-in ended in failure, so Logout must be called before another Login.
        /// </summary>
        public void Login()
        {
            if (FacebookThread != null) return;
            // A Login after Logout starts with the cancel flags cleared.
            CancelFacebook = false;
            CancelMessageCheck = false;
            FacebookThread = new Thread(WorkingThread);
            FacebookThread.IsBackground = true;
            FacebookThread.Start();
        }
        /// <summary>
        /// Only sets flags and drops the thread references; it neither waits for nor aborts the
        /// threads. Each loop sees its flag on its next check and then raises LoggedOut itself.
        /// </summary>
        public void Logout()
        {
            _Online = false;
            if (FacebookThread != null)
            {
                CancelFacebook = true;
                FacebookThread = null;
            }
            if (MessageThread != null)
            {
                CancelMessageCheck = true;
                MessageThread = null;
            }
        }
        /// <summary>
        /// Loads the login page to read its hidden form values, then posts them with the
        /// URL-encoded email and password. The outcome comes from the POST response body and the
        /// cookie store. Any exception returns Unknown with the message in ErrorMessageExtended,
        /// which WorkingThread retries once.
        /// </summary>
        private LoginResult BeginLogin()
        {
            try
            {
                string email = HttpUtility.UrlEncode(User.Email);
                string password = HttpUtility.UrlEncode(User.Password);

                System.Net.HttpWebRequest req = FacebookHTTP.Request("https://login.facebook.com/login.php");
                // Timeouts are in milliseconds: 20 seconds for this page and 15 seconds for each
                // later request.
                req.Timeout = 20000;
                System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                string resStr = sr.ReadToEnd();
                sr.Close();
                // Each hidden input value is read by name from the page and placed in the POST
                // body as-is.
                string version = FacebookHTTP.ExtractFormInputValue(ref resStr, "version", true);
                string return_session = FacebookHTTP.ExtractFormInputValue(ref resStr, "return_session", true);
                string session_key_only = FacebookHTTP.ExtractFormInputValue(ref resStr, "session_key_only", true);
                string lsd = FacebookHTTP.ExtractFormInputValue(ref resStr, "lsd", true);
                string poststr = string.Format("charset_test=%E2%82%AC%2C%C2%B4%2C%E2%82%AC%2C%C2%B4%2C%E6%B0%B4%2C%D0%94%2C%D0%84&version={0}&return_session={1}&session_key_only={2}&charset_test=%E2%82%AC%2C%C2%B4%2C%E2%82%AC%2C%C2%B4%2C%E6%B0%B4%2C%D0%94%2C%D0%84&lsd={3}&email={4}&pass={5}&persistent=1", version, return_session, session_key_only, lsd, email, password);

                req = FacebookHTTP.Request("https://login.facebook.com/login.php?login_attempt=1");
                req.Timeout = 15000;
                FacebookHTTP.SetRequestPost(ref req, poststr);
                res = (System.Net.HttpWebResponse)req.GetResponse();
                // The Location header is read from the POST response before its body, because the
                // machine-setup branch below follows it.
                string Location = res.Headers["Location"];
                sr = FacebookHTTP.ResponseStream(res);
                resStr = sr.ReadToEnd();
                sr.Close();
                // When the login redirects to machine setup, the page is fetched and then a
                // machine name is posted to it. Neither response body is read (each is closed to free
                // its connection), and the login outcome is still decided from the first POST's
                // body and cookies.
                if (!string.IsNullOrEmpty(Location) && res.Headers["Location"].StartsWith(FacebookHTTP.Url(@"https://login.facebook.com/loginnotify/setup_machine.php")))
                {
                    req = FacebookHTTP.Request(Location);
                    req.Timeout = 15000;
                    res = (System.Net.HttpWebResponse)req.GetResponse();
                    res.Close();

                    poststr = "machinename=MessengerDiscovery&remembercomputer=1";
                    req = FacebookHTTP.Request(Location);
                    req.Timeout = 15000;
                    FacebookHTTP.SetRequestPost(ref req, poststr);
                    res = (System.Net.HttpWebResponse)req.GetResponse();
                    res.Close();
                }
                // Tests are tried in this order on the lowercased body. "captcha" wins over
                // everything else, and "maintenance" wins over a valid c_user cookie. A page that
                // mentions "password" counts as invalid only when no numeric c_user cookie exists,
                // and anything else is Unknown.
                if (resStr.ToLower().Contains("captcha"))
                {
                    return LoginResult.LogInExceeded;
                }
                else
                    if (resStr.ToLower().Contains("maintenance"))
                    {
                        return LoginResult.Maintenance;
                    }
                    else
                        if (Cookies.Cookies.ContainsKey("c_user") && long.TryParse(Cookies.Cookies["c_user"], out User._ID))
                            return LoginResult.PasswordAccepted;
                        else
                            if (resStr.ToLower().Contains("password"))
                                return LoginResult.PasswordInvalid;
                            else
                                return LoginResult.Unknown;
            }
            catch (Exception e)
            {
                ErrorMessageExtended = "Exception: " + e.Message;
                return LoginResult.Unknown;
            }
        }

        /// <summary>
        /// Returns true when the parsed response means failure: a null JSON object, null Items, or
        /// an "error" entry that is a long greater than 0. Example: an error value of 0, a missing
        /// "error" key, or an error stored as a non-long type all return false and set
        /// JSONErrorMessage to null.
        /// </summary>
        internal bool CheckJSONForErrors(JSON j)
        {
            //Exceptions where handled will not get this far.  Its for exceptions like when Facebook send back an invalid JSON string, jumbled and junk.
            if (j == null)
            {
                JSONErrorMessage = "JSON string was null";
                return true;
            }
            if (j.Items == null)
            {
                JSONErrorMessage = "No JSON items";
                return true;
            }
            if (j.Items.ContainsKey("error") && j.Items["error"] is long)
            {
                long error = (long)j.Items["error"];
                if (error > 0)
                {
                    // Only when both errorDescription and errorSummary are strings is
                    // JSONErrorMessage rewritten. Otherwise it keeps whatever it held before this
                    // call.
                    if (j.Items.ContainsKey("errorDescription") && j.Items["errorDescription"] is string &&
                                j.Items.ContainsKey("errorSummary") && j.Items["errorSummary"] is string)
                        JSONErrorMessage = string.Format("Facebook JSON error ({0}, Description: ", error) + (string)j.Items["errorDescription"] + "\r\n Summary: " + (string)j.Items["errorSummary"];
                    return true;
                }
            }
            JSONErrorMessage = null;
            return false;
        }
        /// <summary>
        /// Loads the chat popout page, stores the dtsg token, and extracts the value attribute of
        /// the input named post_form_id into User.POSTFORM_ID. Both values are needed later by
        /// SetStatus, UpdateStatusMessage and BecomeFan.
        /// </summary>
        private PostFormIDResult GetPostFormID()
        {
            try
            {
                System.Net.HttpWebRequest req = FacebookHTTP.Request("https://www.facebook.com/presence/popout.php");
                System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                string resStr = sr.ReadToEnd();
                sr.Close();
                // An exact text match; any other maintenance wording does not produce Maintenance
                // here.
                if (resStr.Contains("presence.shutdown(false, \"Chat is down for maintenance at this time.\")"))
                    return PostFormIDResult.Maintenance;

                // Stored before the post_form_id search, so the token is kept even when that
                // search fails.
                User.Dtsg = FacebookHTTP.ExtractDtsg(resStr);

                string search = "name=\"post_form_id\"";
                int index = resStr.IndexOf(search);
                // A match at position 0 is treated the same as no match.
                if (index > 0)
                {
                    search = "<";
                    // This steps back to the '<' that opens the tag, so the value attribute is
                    // found even when it comes before name="post_form_id" in the tag; it must
                    // stand before the tag's end.
                    index = resStr.LastIndexOf(search, index);
                    int tagEnd = resStr.IndexOf('>', index);
                    search = " value=\"";
                    index = resStr.IndexOf(search, index);
                    int endIndex = -1;
                    // Example: for <input value="abc" name="post_form_id"> the search starts at
                    // '<', finds value=" before '>', and extracts abc. If the first value=" after
                    // '<' lies past the tag's '>', endIndex stays -1 and the result is
                    // UnknownError.
                    if (index > -1 && index < tagEnd)
                    {
                        index += search.Length;
                        endIndex = resStr.IndexOf('\"', index);
                    }
                    if (index > -1 && endIndex > -1)
                        User.POSTFORM_ID = resStr.Substring(index, endIndex - index);
                    else
                    {
                        ErrorMessageExtended = "Post form was unabled to be extracted. Response:" + resStr;
                        return PostFormIDResult.UnknownError;
                    }
                }
                else
                {
                    ErrorMessageExtended = "Post form was unabled to be extracted. Response:" + resStr;
                    return PostFormIDResult.UnknownError;
                }
                ErrorMessage = null;
                ErrorMessageExtended = null;
                return PostFormIDResult.Succeeded;
            }
            catch (Exception e)
            {
                ErrorMessageExtended = "Exception: " + e.Message + "\r\n\r\n" + e.StackTrace.ToString();
                return PostFormIDResult.UnknownError;
            }
        }
        /// <summary>
        /// Reads the user's picture, full name and optional status from the mobile profile page.
        /// The picture is optional, but if its src is found without a closing quote the call fails.
        /// The full name is required. On success it raises ProfileUpdated, except on the first call
        /// for this instance.
        /// </summary>
        private bool GetProfile()
        {
            try
            {
                System.Net.HttpWebRequest req = FacebookHTTP.Request("https://m.facebook.com/profile.php?WAP_CSS=1");
                System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                string resStr = sr.ReadToEnd();
                sr.Close();

                string search = "src=\"http://profile.ak.fbcdn.net/";
                int index = resStr.IndexOf(search);
                if (index > 0)
                {
                    search = "\"";
                    // The first quote after the match is the one that opens src, so adding 1
                    // points at the start of the URL, and endIndex is its closing quote.
                    index = resStr.IndexOf(search, index) + 1;
                    int endIndex = resStr.IndexOf('\"', index);
                    if (endIndex >= 0)
                    {
                        User.SetImage(FacebookHTTP.Url(resStr.Substring(index, endIndex - index)));
                    }
                    else
                    {
                        ErrorMessageExtended = "Profile pic was unabled to be extracted. Response: " + resStr;
                        return false;
                    }
                }

                search = "<div class=\"profile_name\"><strong>";
                int start = resStr.IndexOf(search);
                int end;
                if (start > 0)
                {
                    start += search.Length;
                    end = resStr.IndexOf("</strong>", start);
                    if (end >= 0)
                    {
                        User._FullName = resStr.Substring(start, end - start);
                    }
                    else
                    {
                        ErrorMessageExtended = "FullName was unabled to be extracted. Response: " + resStr;
                        return false;
                    }
                }
                else
                {
                    ErrorMessageExtended = "FullName was unabled to be extracted";
                    return false;
                }
                // The status message is optional: <div class="status">text <small>when</small></div>.
                search = "<div class=\"status\">";
                start = resStr.IndexOf(search);
                // Searching from start + 1 also works when start is -1; the start > 0 test below
                // then rejects the match.
                end = resStr.IndexOf("</small>", start + 1);
                if (start > 0 && end > 0)
                {
                    // Example: for <div class="status">Hi &amp; you <small>2 hours ago</small>,
                    // the text between the tags splits on <small> into "Hi &amp; you " and "2
                    // hours ago". StatusUpdate becomes "Hi & you" and StatusUpdateOn becomes "2
                    // hours ago". With no <small> part, StatusUpdateOn is null.
                    string[] status = resStr.Substring(start + search.Length, end - start - search.Length).Split(new[] { "<small>" }, StringSplitOptions.None);
                    User.StatusUpdate = HttpUtility.HtmlDecode(status[0].Trim());
                    User.StatusUpdateOn = status.Length > 1 ? status[1] : null;
                }
                ErrorMessage = null;
                ErrorMessageExtended = null;
                if (!_initialProfile)
                    RaiseProfileUpdated();
                else
                    _initialProfile = false;
                return true;
            }
            catch (Exception e)
            {
                ErrorMessageExtended = "Exception: " + e.Message + "\r\n\r\n" + e.StackTrace.ToString();
                return false;
            }
        }
        /// <summary>
        /// Posts the chat visibility setting with the post form ID and dtsg from GetPostFormID. It
        /// returns false when the POST body cannot be set, the JSON reports an error, or any
        /// exception occurs, and puts the reason in ErrorMessageExtended.
        /// </summary>
        private bool SetStatus()
        {
            try
            {
                string poststr = string.Format("visibility=true&post_form_id={0}&__a=1&fb_dtsg={1}&source=chat", User.POSTFORM_ID, User.Dtsg);
                System.Net.HttpWebRequest req = FacebookHTTP.Request("https://www.facebook.com/ajax/chat/settings.php");
                if (!FacebookHTTP.SetRequestPost(ref req, poststr))
                {
                    ErrorMessageExtended = "SetRequestPost failed.";
                    return false;
                }
                System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                string resStr = sr.ReadToEnd();
                sr.Close();

                JSON j = new JSON(resStr);
                if (CheckJSONForErrors(j))
                {
                    ErrorMessageExtended = "JSON error: " + JSONErrorMessage;
                    return false;
                }
                return true;
            }
            catch (Exception e)
            {
                ErrorMessageExtended = "Set status exception: " + e.Message + "\r\n\r\n" + e.StackTrace.ToString();
                return false;
            }
        }

        /// <summary>
        /// Thread-pool body for UpdateStatusMessage. The outcome is reported only through
        /// StatusMessageUpdateSucceeded or StatusMessageUpdateFailed, and any exception in the
        /// request raises the failed event. If the POST body cannot be set, it returns with neither
        /// event.
        /// </summary>
        private void UpdateStatusMessage_Pool(object sUpdate)
        {
            if (sUpdate is StatusUpdate)
            {
                StatusUpdate update = (StatusUpdate)sUpdate;
                try
                {
                    string encMessage = HttpUtility.UrlEncode(update.Message);

                    // User.ID comes from the c_user cookie parsed by BeginLogin. The message is
                    // URL-encoded, while the other values are inserted as stored.
                    string poststr = string.Format("action=HOME_UPDATE&home_tab_id=1&profile_id={0}&target_id={1}&status={2}&display_context=home&post_form_id={3}&ajax_log=1&post_form_id_source=AsyncRequest&__a=1", User.ID, update.TargetID, encMessage, User.POSTFORM_ID);
                    System.Net.HttpWebRequest req = FacebookHTTP.Request("https://www.facebook.com/ajax/updatestatus.php");
                    if (!FacebookHTTP.SetRequestPost(ref req, poststr))
                    {
                        ErrorMessageExtended = "SetRequestPost failed.";
                        return;
                    }
                    System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                    System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                    string resStr = sr.ReadToEnd();
                    sr.Close();

                    JSON j = new JSON(resStr);

                    if (CheckJSONForErrors(j))
                        RaiseStatusMessageUpdateFailed(update);
                    else
                        RaiseStatusMessageUpdateSucceeded(update);
                }
                catch
                {
                    RaiseStatusMessageUpdateFailed(update);
                }
            }
        }
        /// <summary>
        /// A null or empty message is ignored without any event. Otherwise the request is queued
        /// and the method returns at once.
        /// </summary>
        public void UpdateStatusMessage(string Message, Int64 targetid)
        {
            if (string.IsNullOrEmpty(Message)) return;
            StatusUpdate update = new StatusUpdate();
            update.TargetID = targetid;
            update.Message = Message;
            ThreadPool.QueueUserWorkItem(UpdateStatusMessage_Pool, update);
        }
        /// <summary>
        /// Uses a target ID of 0.
        /// </summary>
        public void UpdateStatusMessage(string Message)
        {
            UpdateStatusMessage(Message, 0);
        }

        /// <summary>
        /// Thread-pool body for BecomeFan. No event reports the result, and exceptions are
        /// discarded.
        /// </summary>
        private void BecomeFan_Pool(object ID)
        {
            if (ID is Int64)
            {
                Int64 id = (Int64)ID;
                try
                {
                    string poststr = string.Format("fbpage_id={0}&add=1&reload=1&preserve_tab=1&use_primer=1&post_form_id={1}&post_form_id_source=AsyncRequest&__a=1", id, User.POSTFORM_ID);
                    System.Net.HttpWebRequest req = FacebookHTTP.Request("https://www.facebook.com/ajax/pages/fan_status.php");
                    if (!FacebookHTTP.SetRequestPost(ref req, poststr))
                    {
                        ErrorMessageExtended = "SetRequestPost failed.";
                        return;
                    }
                    System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                    System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                    string resStr = sr.ReadToEnd();
                    sr.Close();
                }
                catch
                {

                }
            }
        }
        /// <summary>
        /// An ID of 0 is ignored.
        /// </summary>
        public void BecomeFan(Int64 ID)
        {
            if (ID == 0)
                return;
            ThreadPool.QueueUserWorkItem(BecomeFan_Pool, ID);
        }

        /// <summary>
        /// Thread-pool body for GetContactWall. It fetches the contact's lite page, cuts out the
        /// &lt;head&gt; section and the story list, and raises ContactWallAvailable with both.
        /// Exceptions are discarded, so a failed fetch raises no event.
        /// </summary>
        private void GetContactWall_Pool(object ID)
        {
            if (ID is Int64)
            {
                Int64 id = (Int64)ID;
                // Repeated here because the pool method can be queued with any boxed value, not
                // only through GetContactWall.
                if (id == 0) return;
                try
                {
                    System.Net.HttpWebRequest req = FacebookHTTP.Request(string.Format("https://lite.facebook.com/p/{0}/", id));
                    req.AllowAutoRedirect = true;
                    System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                    System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                    string resStr = sr.ReadToEnd();
                    sr.Close();

                    // If <head> is present but </head> is not, headOnly holds the whole rest of
                    // the page from <head> on. If <head> is absent, it stays empty.
                    string headOnly = string.Empty;
                    string str = "<head>";
                    int index;

                    index = resStr.IndexOf(str);
                    if (index > 0)
                    {
                        headOnly = resStr.Substring(index);
                        str = "</head>";

                        index = headOnly.IndexOf(str);
                        if (index > 0)
                            headOnly = headOnly.Substring(0, index + str.Length);
                    }

                    // Example: the list body after <ul class="LStreamView"> is kept up to the
                    // first paginator dummy story item. If that item is missing, it is kept to the
                    // end of the page. If the list itself is missing, the whole page is wrapped
                    // below.
                    str = "<ul class=\"LStreamView\">";
                    index = resStr.IndexOf(str);
                    if (index > 0)
                    {
                        resStr = resStr.Substring(index + str.Length);

                        str = "<li class=\"story paginatorDummyStory\">";

                        index = resStr.IndexOf(str);
                        if (index > 0)
                        {
                            resStr = resStr.Substring(0, index);
                        }
                    }

                    // The kept fragment is wrapped in its own body and list elements, so the event
                    // always receives a complete body element.
                    resStr = "<body class=\"LProfileView\"><ul class=\"LStreamView\">\r\n" + resStr + "</ul></body>";
                    RaiseContactWallAvailable(id, headOnly, resStr);
                }
                catch
                {

                }
            }
        }
        public void GetContactWall(Int64 ID)
        {
            if (ID == 0)
                return;
            ThreadPool.QueueUserWorkItem(GetContactWall_Pool, ID);
        }

        /// <summary>
        /// Thread-pool body for GetContactInfo, built like GetContactWall_Pool but for the info
        /// page. It raises ContactInfoAvailable with the head section and the wrapped info pane,
        /// and discards exceptions.
        /// </summary>
        private void GetContactInfo_Pool(object ID)
        {
            if (ID is Int64)
            {
                Int64 id = (Int64)ID;
                if (id == 0) return;
                try
                {
                    System.Net.HttpWebRequest req = FacebookHTTP.Request(string.Format("https://lite.facebook.com/p/{0}/info/", id));
                    req.AllowAutoRedirect = true;
                    System.Net.HttpWebResponse res = (System.Net.HttpWebResponse)req.GetResponse();
                    System.IO.StreamReader sr = FacebookHTTP.ResponseStream(res);
                    string resStr = sr.ReadToEnd();
                    sr.Close();

                    // headOnly stays empty when <head> is absent, and runs to the page end when
                    // </head> is absent.
                    string headOnly = string.Empty;
                    string str = "<head>";
                    int index;

                    index = resStr.IndexOf(str);
                    if (index > 0)
                    {
                        headOnly = resStr.Substring(index);
                        str = "</head>";

                        index = headOnly.IndexOf(str);
                        if (index > 0)
                            headOnly = headOnly.Substring(0, index + str.Length);
                    }

                    // The pane is kept from its opening div up to the last </div> before the first
                    // flush div. If the flush div is missing, it runs to the page end. If the pane
                    // is missing, the whole page is wrapped.
                    str = "<div class=\"LProfileInfoPane\">";
                    index = resStr.IndexOf(str);
                    if (index > 0)
                    {
                        resStr = resStr.Substring(index);

                        str = "<div class=\"flush\">";

                        index = resStr.IndexOf(str);
                        if (index > 0)
                        {
                            index = resStr.LastIndexOf("</div>", index);
                            resStr = resStr.Substring(0, index);
                        }
                    }
                    RaiseContactInfoAvailable(id, headOnly, "<body><div id=\"contentWrapper\">" + resStr + "</div></body>");
                }
                catch
                {

                }
            }
        }
        /// <summary>
        /// An ID of 0 is ignored. Otherwise the fetch is queued and the result arrives only through
        /// ContactInfoAvailable.
        /// </summary>
        public void GetContactInfo(Int64 ID)
        {
            if (ID == 0)
                return;
            ThreadPool.QueueUserWorkItem(GetContactInfo_Pool, ID);
        }
    }
}
