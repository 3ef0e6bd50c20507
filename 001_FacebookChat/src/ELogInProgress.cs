namespace FacebookChat
{
    public enum ELogInProgress
    {
        PasswordInvalid,
        LogInExceeded,
        Maintenance,
        UnknownError,
        PasswordAccepted,
        LogInFailed,
        LoadingContacts,
        SignInComplete,
        // The names the program reads. Visual Basic ignores case, so LoginFailed and LoginExceeded
        // already bind to LogInFailed and LogInExceeded.
        InvalidUsernamePass = PasswordInvalid,
        AttemptsExceeded = LogInExceeded,
        UnknownLoginError = UnknownError,
        LoggedIn = SignInComplete
    }
}
