/*
 * Supplies every user-facing text of a device protection app as flat string arrays, one builder
 * method per language, and chooses one of them from the current UI culture. LoadStrings tests the
 * UI culture name against language prefixes in a fixed order and returns the matching builder's
 * array, or DefaultLang's when no prefix matches. All arrays share one positional layout, so a
 * caller reads a given message at the same index in any language: 0 to 3 registration, 4 to 14
 * disabling, 15 to 23 uninstalling, 24 the not-registered notice, and from 25 on button labels and
 * window notices. The three culture-name helpers only read CultureInfo and share no state with the
 * tables.
 */
using System.Globalization;

namespace ValneLin.PririRex.Culture
{
    /// <summary>
    /// Has no fields or caches: each table method allocates a new array from literals on every
    /// call, so a caller may overwrite elements of its copy without affecting later calls, and each
    /// LoadStrings call pays that allocation again.
    /// </summary>
    public static class CultureInformation
    {
        /// <summary>
        /// Retrieve name of the current culture
        /// </summary>
        public static string CultureName() { return CultureInfo.CurrentCulture.Name; }

        /// <summary>
        /// Retrieve name of the current UI culture
        /// </summary>
        public static string CultureUIName() { return CultureInfo.CurrentUICulture.Name; }

        /// <summary>
        /// Retrieve UI two letter language code
        /// </summary>
        public static string CultureUITwoLetter() { return CultureInfo.CurrentUICulture.TwoLetterISOLanguageName.ToUpper(); }

        /// <summary>
        /// Fallback table that LoadStrings returns when the UI culture name contains none of its
        /// ten prefixes. It has 39 entries, indexes 0 to 38, as do EnglishLang and SpanishLang; the
        /// other eight tables end at index 36, so reading index 37 or 38 from one of them throws
        /// IndexOutOfRangeException.
        /// </summary>
        public static string[] DefaultLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Your device has been registered correctly. Pririrex protocols have been activated. The configuration tool will now close.";
            // Index 1: the message for a registration that reports an error.
            string ConfigFail = "Register error was returned.";
            // Index 2: the message for a failure to start the installer, telling the user to run
            // it by hand.
            string ConfigInstallFail = "Error while trying to run the installer, please run manually.";
            // Index 3: the label of the register-device action.
            string ConfigLbl0 = "Register Device";

            //Disable Protection
            string DisableLbl0 = "Disabling this feature will weaken the security of your computer by allowing remote connection attempts from unverified sources. Are you sure you want to disable the ValneLin PririRex? Click 'Cancel' if you are not sure, otherwise Click 'Proceed' to disable the ValneLin PririRex.";
            // Index 5: asks whether the user understands the risk of disabling; index 17 is the
            // uninstall counterpart.
            string DisableLbl1 = "Do you understand the risk of deactivating the PririRex protection?";
            // Index 6: asks for the emailed 8-digit code that disabling needs; index 18 asks for
            // the code that uninstalling needs.
            string DisableLbl2 = "Please enter your 8-digit code you will receive via email to disable the PririRex protection.";
            // Index 7: the disable success message, with its minute count written into the literal
            // rather than filled in by a caller.
            string DisableLbl3 = "You have successfully disabled your ValneLin PririRex protection, please allow up to 60 minutes of technical time for the process to complete.";
            // Index 8: the wrong-code message; index 20 holds a separate literal with the same
            // text for the uninstall flow, so editing one leaves the other unchanged.
            string DisableLbl4 = "Disable code is incorrect. Please try again.";
            // Index 9: a chat message phrased in the user's own words, asking whether they are
            // safe during the delay; index 21 is the uninstall version.
            string DisableLbl5 = "Hi. My PririRex protection will be disabled in 60 minutes, am I safe?";
            // Index 10: a short notice that disabling has finished, distinct from the longer index
            // 7 message.
            string DisableLbl6 = "The PririRex protection has been successfully disabled.";
            // Index 11: tells the user that a message went to their technician and where in the
            // companion app to read it.
            string DisableLbl7 = "We have sent a message to your ValneLin Technician. Please open conversations in your ValneLin IntelliGuard app to view it.";
            // Index 12: another message in the user's own words, asking for help before disabling;
            // index 23 is the uninstall version.
            string DisableLbl8 = "Hi. I am unsure about deactivating my PririRex protection. Can you help me?";
            // Index 13: the notice for a blocked remote connection program, pointing the user to
            // disabling the protection or calling support.
            string DisableLbl9 = "ValneLin PririRex has just blocked a potencially suspicious remote connection program. This was for your own safety. Remember that ValneLin Technicians only use verified remote connection software to assist you. If you are sure that you want to run the blocked software, please disable the PririRex protection or call ValneLin Support.";
            // Index 14: the user-worded report of a scam alert, last element of the 4 to 14
            // disable range.
            string DisableLbl10 = "Hi. My computer just got alerted with a Scam Alert.";

            //Uninstall Protection
            string UninstallLbl0 = "Uninstalling this feature will weaken the security of your computer by allowing remote connection attempts from unverified sources. Are you sure you want to uninstall the ValneLin PririRex? Click 'Cancel' if you are not sure, otherwise Click 'Proceed' to uninstall the ValneLin PririRex.";
            // Index 16 holds this empty literal in every table; it still takes a slot, so removing
            // it would shift indexes 17 to 23 and every element after them.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question, matching index 5 of the disable flow.
            string UninstallLbl2 = "Do you understand the risk of uninstalling ValneLin PririRex?";
            // Index 18: asks for the emailed code that uninstalling needs.
            string UninstallLbl3 = "Please enter the 8-digit code you have received in your email to uninstall the ValneLin PririRex.";
            // Index 19: the uninstall success message, like index 7 with its minute count written
            // into the literal.
            string UninstallLbl4 = "You have successfully uninstalled ValneLin PririRex, for security purposes please allow up to 60 minutes for the process to complete.";
            // Index 20: repeats the index 8 wrong-code text word for word.
            string UninstallLbl5 = "Disable code is incorrect. Please try again.";
            // Index 21: the user-worded safety question for a pending uninstall.
            string UninstallLbl6 = "Hi. My PririRex protection will be uninstalled in 60 minutes, am I safe?";
            // Index 22: a short title-style text stating that the uninstall took place.
            string UninstallLbl7 = "ValneLin PririRex Uninstalled";
            // Index 23: the user-worded request for help before uninstalling, closing the 15 to 23
            // uninstall range.
            string UninstallLbl8 = "Hi. I am unsure about uninstalling my PririRex protection. Can you help me?";

            //Other
            string NotifyLbl0 = "Device not registered, please register before opening this app.";


            #endregion

            // The order of this initializer is the contract: callers index by position, so
            // inserting, removing or swapping an element shifts every later index here and breaks
            // the match with the other tables. The inline literals from index 25 on are 25
            // activate, 26 disable, 27 refresh, 28 exit, 29 proceed, 30 cancel, 31 to 33 the three
            // answers (back to safety, accept the risk, check with a technician), 34 close, 35 and
            // 36 the notices about minimizing instead of closing during a running disable or
            // uninstall job, and 37 and 38 the terms statement and its acceptance.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Activate Protection",
                "Disable Protection",
                "Refresh",
                "Exit",
                "PROCEED",
                "CANCEL",
                "No, take me back to safety",
                "Yes, I understand the risks",
                "I am not sure, verify with my ValneLin Technician",
                "Close",
                "You should not close this window when the current disable job is active, we will minimize the window instead.",
                "You should not close this window when the current uninstall job is active, we will minimize the window instead.",
                "I understand that for device security purposes, this app has enhanced features such as prolonged disabling and uninstallation time.",
                "I accept the above terms and conditions."
            };
        }

        /// <summary>
        /// Returned for any UI culture name containing "en-", such as "en-US" or "en-GB"; a bare
        /// neutral "en" has no hyphen and gets DefaultLang instead. It keeps DefaultLang's 39-entry
        /// layout, built from its own separate literals.
        /// </summary>
        public static string[] EnglishLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Your device has been registered correctly. Pririrex protocols have been activated. The configuration tool will now close.";
            // Index 1: the registration error text; editing DefaultLang's copy does not change
            // this one.
            string ConfigFail = "Register error was returned.";
            // Index 2: the installer failure text.
            string ConfigInstallFail = "Error while trying to run the installer, please run manually.";
            // Index 3: the register-device label.
            string ConfigLbl0 = "Register Device";

            //Disable Protection
            string DisableLbl0 = "Disabling this feature will weaken the security of your computer by allowing remote connection attempts from unverified sources. Are you sure you want to disable the ValneLin PririRex? Click 'Cancel' if you are not sure, otherwise Click 'Proceed' to disable the ValneLin PririRex.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Do you understand the risk of deactivating the PririRex protection?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Please enter your 8-digit code you will receive via email to disable the PririRex protection.";
            // Index 7 holds a {0} composite format item where DefaultLang writes the minute count;
            // string.Format(text, 60) yields "...up to 60 minutes...", while a caller that shows
            // the entry unformatted displays the braces literally.
            string DisableLbl3 = "You have successfully disabled your ValneLin PririRex protection, please allow up to {0} minutes of technical time for the process to complete.";
            // Index 8: the wrong disable code message.
            string DisableLbl4 = "Disable code is incorrect. Please try again.";
            // Index 9: here the minute count is part of the literal, unlike index 7 of this same
            // table.
            string DisableLbl5 = "Hi. My PririRex protection will be disabled in 60 minutes, am I safe?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "The PririRex protection has been successfully disabled.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "We have sent a message to your ValneLin Technician. Please open conversations in your ValneLin IntelliGuard app to view it.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hi. I am unsure about deactivating my PririRex protection. Can you help me?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex has just blocked a suspicious remote connection program. This was for your own safety. Remember that ValneLin Technicians only use verified remote connection software to assist you. If you are sure that you want to run the blocked software, please disable the PririRex protection or call ValneLin Support.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hi. My computer just got alerted with a Scam Alert.";

            //Uninstall Protection
            string UninstallLbl0 = "Uninstalling this feature will weaken the security of your computer by allowing remote connection attempts from unverified sources. Are you sure you want to uninstall the ValneLin PririRex? Click 'Cancel' if you are not sure, otherwise Click 'Proceed' to uninstall the ValneLin PririRex.";
            // Index 16: the empty slot that keeps the uninstall texts at 17 to 23.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Do you understand the risk of uninstalling ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Please enter the 8-digit code you have received in your email to uninstall the ValneLin PririRex.";
            // Index 19: the uninstall success message; unlike index 7 it has no format item, so
            // string.Format leaves it unchanged.
            string UninstallLbl4 = "You have successfully uninstalled ValneLin PririRex, for security purposes please allow up to 60 minutes for the process to complete.";
            // Index 20: the same text as index 8.
            string UninstallLbl5 = "Disable code is incorrect. Please try again.";
            // Index 21: the user-worded safety question about the pending uninstall.
            string UninstallLbl6 = "Hi. My PririRex protection will be uninstalled in 60 minutes, am I safe?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex Uninstalled";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Hi. I am unsure about uninstalling my PririRex protection. Can you help me?";

            //Other
            string NotifyLbl0 = "Device not registered, please register before opening this app.";


            #endregion

            // Same element order and count as DefaultLang, ending with the two terms texts at
            // indexes 37 and 38.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Activate Protection",
                "Disable Protection",
                "Refresh",
                "Exit",
                "PROCEED",
                "CANCEL",
                "No, take me back to safety",
                "Yes, I understand the risks",
                "I am not sure, verify with my ValneLin Technician",
                "Close",
                "You should not close this window when the current disable job is active, we will minimize the window instead.",
                "You should not close this window when the current uninstall job is active, we will minimize the window instead.",
                "I understand that for device security purposes, this app has enhanced features such as prolonged disabling and uninstallation time.",
                "I accept the above terms and conditions."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "da-", such as "da-DK". Its array has 37
        /// entries, indexes 0 to 36, so reading the terms texts at 37 or 38 from it throws
        /// IndexOutOfRangeException.
        /// </summary>
        public static string[] DanishLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Din enhed er blevet registreret korrekt. PririRex protokoller er blevet aktiveret. Konfigurations værktøjet lukker nu.";
            // Index 1: the registration error text.
            string ConfigFail = "Registrerings fejl er vendt tilbage.";
            // Index 2: the installer failure text.
            string ConfigInstallFail = "Fejl ved kørsel af installations program, venligst kør manuelt.";
            // Index 3: the register-device label.
            string ConfigLbl0 = "Registrer Enhed";

            //Disable Protection
            string DisableLbl0 = "Deaktivering af denne funktion vil svække sikkerheden på din computer! Er du sikker på at du vil deaktivere denne funktion? Klik 'Annuller' hvis du ikke er sikker, eller klik 'Fortsæt' for at deaktivere ValneLin PririRex beskyttelsen.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Forstår du risikoen ved at deaktivere PririRex beskyttelsen?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Venligst skriv din 8-cifret kode, som du vil modtage via e-mail, for at deaktivere PririRex beskyttelsen.";
            // Index 7: the success text with the delay written in, so no string.Format step is
            // needed for it.
            string DisableLbl3 = "Du har succesfuldt deaktiveret din beskyttelse, venligst lad der gå op til 60 minutter af teknisk tid for at processen bliver fuldført.";
            // Index 8: the wrong disable code message; index 20 carries the same wording.
            string DisableLbl4 = "Deaktiverings kode er forkert. Prøv igen.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Hej. Min PririRex beskyttelse bliver deaktiveret om 60 minutter, er jeg sikker?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "PririRex beskyttelsen er blevet succesfuldt deaktiveret.";
            // Index 11: the message-sent notice, naming the conversations view in single quotes.
            string DisableLbl7 = "Vi har sendt en besked til din ValneLin tekniker. Venligst åben 'Samtaler' i dit ValneLin IntelliGuard program for at se beskeden.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hej. Jeg er usikker på om jeg skal deaktivere min PririRex beskyttelse. Kan du hjælpe mig?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex har lige blokeret et mistænkeligt fjernstyrings program. Dette var for din egen sikkerhed. Husk at ValneLin teknikere kun bruger verificeret fjernstyrings software for at hjælpe dig. Hvis du er sikker på at du vil køre den blokerede software, skal du deaktivere PririRex beskyttelsen eller ringe til ValneLin support.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hej. Min computer er lige blevet advaret om en Scam Advarsel.";

            //Uninstall Protection
            string UninstallLbl0 = "Afinstallation af denne funktion vil svække sikkerheden på din computer! Er du sikker på at du vil afinstallere ValneLin PririRex? Klik 'Annuller' hvis du ikke er sikker, eller klik 'Fortsæt' for at afinstallere ValneLin PririRex.";
            // Index 16: the empty slot that holds the uninstall texts at 17 to 23.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Forstår du risikoen ved at afinstallere ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Venligst skriv den 8-cifret kode, som du har modtaget på din email, for at afinstallere ValneLin PririRex beskyttelsen.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Du har succesfuldt afinstalleret ValneLin PririRex, venligst lad der gå op til 60 minutter af teknisk tid for at processen bliver fuldført.";
            // Index 20: the wrong-code text, repeated from index 8.
            string UninstallLbl5 = "Deaktiverings kode er forkert. Prøv igen.";
            // Index 21: the user-worded safety question for the pending uninstall.
            string UninstallLbl6 = "Hej. Min PririRex beskyttelse vil blive afinstalleret om 60 minutter. Er jeg sikker?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex Afinstalleret";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Hej. Jeg er usikker på om jeg skal afinstallere min PririRex beskyttelse. Kan du hjælpe mig?";

            //Other
            string NotifyLbl0 = "Enhed ikke registreret, venligst registrer enhed før du åbner dette program.";

            #endregion

            // Ends at index 36 with the uninstall close notice; indexes 0 to 36 line up with
            // DefaultLang position for position.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Aktiver Beskyttelse",
                "Deaktiver Beskyttelse",
                "Genindlæs",
                "Afslut",
                "FORTSÆT",
                "ANNULLER",
                "Nej, tag mig tilbage i sikkerhed.",
                "Ja, jeg forstår risici.",
                "Jeg er ikke sikker, verificer med min ValneLin tekniker.",
                "Luk",
                "Du skal ikke lukke dette vindue imens deaktiveringen er aktiv, vi vil minimere vinduet i stedet for.",
                "Du skal ikke lukke dette vindue imens afinstallationen er aktiv, vi vil minimere vinduet i stedet for."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "nl-", so both "nl-NL" and "nl-BE" land here.
        /// It has 37 entries, indexes 0 to 36.
        /// </summary>
        public static string[] DutchLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Uw apparaat is correct geregistreerd. PririRex protocollen zijn geactiveerd. De configuratie tool zal nu afsluiten.";
            // Index 1: the registration error text.
            string ConfigFail = "Er is een registerfout ontvangen.";
            // Index 2: the installer failure text.
            string ConfigInstallFail = "Fout tijdens het uitvoeren van het installatieprogramma, voer dit handmatig uit.";
            // Index 3: the register-device label.
            string ConfigLbl0 = "Apparaat registreren";

            //Disable Protection
            string DisableLbl0 = "Het deactiveren van dit onderdeel vermindert de beveiliging van uw computer! Weet u zeker dat u dit onderdeel wilt deactiveren? Klik op 'Annuleren' als u niet zeker bent, anders klik op 'Doorgaan' om de ValneLin PririRex beveiliging te deactiveren.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Begrijpt u wat het risico is van het deactiveren van de PririRex beveiliging?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Voer uw 8-cijferige code in die u per email heeft ontvangen om de PririRex beveiliging uit te schakelen.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "U heeft succesvol uw beveiliging uitgeschakeld, wacht tot 60 minuten zodat het proces is voltooid";
            // Index 8: the wrong disable code message.
            string DisableLbl4 = "Code voor uitschakelen is onjuist. Probeer het opnieuw.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Hallo. Mijn PririRex beveiliging zal over 60 minuten uitgeschakeld worden, ben ik nog veilig?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "De PririRex beveiliging is succesvol uitgeschakeld.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "We hebben een bericht verstuurd naar uw ValneLin Technicus. Open het berichtencentrum in uw ValneLin IntelliGuard app om het te bekijken.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hallo. Het is mij onduidelijk omtrent het uitschakelen van mijn PririRex beveiliging. Kunnen jullie mij helpen?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex heeft zojuist een verdacht programma voor verbinding op afstand geblokkeerd. Dit was voor uw eigen veiligheid. Onthoudt dat ValneLin Technici alleen geverifieerde software voor verbinding op afstand gebruiken om u te assisteren.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hallo. Mijn computer is zojuist gealarmeerd met een Scam Alert.";

            //Uninstall Protection
            string UninstallLbl0 = "Het de-installeren van dit onderdeel vermindert de beveiliging van uw computer! Weet u zeker dat u de ValneLin PririRex wilt de-installeren? Klik op 'Annuleren' als u niet zeker bent, anders klik op 'Doorgaan' om de ValneLin PririRex te de-installeren.";
            // Index 16: the empty slot before the uninstall texts.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Begrijpt u het gevaar van het de-installeren van ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Voer de 8-cijferige code in die u per email heeft ontvangen om de ValneLin PririRex te de-installeren.";
            // Index 19: the uninstall success message slot.
            string UninstallLbl4 = "U heeft succesvol uw beveiliging uitgeschakeld, wacht tot 60 minuten zodat het proces is voltooid";
            // Index 20: the wrong-code message slot of the uninstall flow.
            string UninstallLbl5 = "Code voor uitschakelen is onjuist. Probeer het opnieuw.";
            // Index 21: the user-worded safety question slot of the uninstall flow.
            string UninstallLbl6 = "Hallo. Mijn PririRex beveiliging zal over 60 minuten uitgeschakeld worden, ben ik nog veilig?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex is verwijderd";
            // Index 23: the user-worded help request slot of the uninstall flow.
            string UninstallLbl8 = "Hallo. Het is mij onduidelijk omtrent het uitschakelen van mijn PririRex beveiliging. Kunnen jullie mij helpen?";

            //Other
            string NotifyLbl0 = "Apparaat is niet geregistreerd, registreer u voordat u deze app opent.";

            #endregion

            // Returns indexes 0 to 36 in DefaultLang's order; the table has no entries at 37 or
            // 38.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Antivirus Bescherming",
                "Beveiliging uitschakelen",
                "Vernieuwen",
                "Afsluiten",
                "DOORGAAN",
                "ANNULEREN",
                "Nee, breng me terug in veiligheid",
                "Ja, ik begrijp de risico's",
                "Ik weet het niet zeker en ik wil dit verifiëren met mijn ValneLin ITer.",
                "Sluiten",
                "U dient dit venster niet te sluiten wanneer de huidige uitschakel taak actief is, in plaats daarvan zullen we het venster minimaliseren.",
                "U dient dit venster niet te sluiten wanneer de huidige deïnstallatie taak actief is, in plaats daarvan zullen we het venster minimaliseren."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "fr-", such as "fr-FR", "fr-BE" or "fr-CA". It
        /// has 37 entries, indexes 0 to 36.
        /// </summary>
        public static string[] FrenchLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Votre appareil a été enregistré correctement. Les protocoles PririRex (anti-arnaque) ont été activés. L'outil de configuration va maintenant se fermer.";
            // Index 1: the registration error text.
            string ConfigFail = "Une erreur de registre a été renvoyée.";
            // Index 2: the installer failure text.
            string ConfigInstallFail = "Erreur lors de la tentative d'exécution du programme d'installation, veuillez l'exécuter manuellement.";
            // Index 3: the register-device label.
            string ConfigLbl0 = "Enregistrer l'appareil";

            //Disable Protection
            string DisableLbl0 = "La désactivation de cette fonctionnalité affaiblira la sécurité de votre ordinateur! Voulez-vous vraiment désactiver cette fonctionnalité? Cliquez sur 'Annuler' si vous n'êtes pas sûr, sinon cliquez sur 'Continuer' pour désactiver la protection ValneLin PririRex.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Comprenez-vous le risque de désactiver la protection PririRex?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Veuillez entrer votre code à 8 chiffres que vous recevrez par e-mail pour désactiver la protection PririRex.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Vous avez désactivé votre protection avec succès, veuillez allouer jusqu'à 60 minutes de temps technique pour que le processus se termine.";
            // Index 8: the wrong disable code message, repeated at index 20.
            string DisableLbl4 = "Le code de désactivation est incorrect. Veuillez réessayer.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Bonjour. Ma protection PririRex sera désactivée dans 60 minutes, suis-je en sécurité?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "La protection PririRex a été désactivée avec succès.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Nous avons envoyé un message à votre technicien ValneLin. Veuillez ouvrir les conversations dans votre application ValneLin IntelliGuard pour l'afficher.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Bonjour. J'hésite à désactiver ma protection PririRex. Pouvez-vous m'aider?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex vient de bloquer un programme suspect de connexion à distance. C'était pour votre propre sécurité. N'oubliez pas que les techniciens d'ValneLin utilisent uniquement un logiciel de connexion à distance vérifié pour vous aider. Si vous êtes sûr de vouloir exécuter le logiciel bloqué, veuillez désactiver la protection PririRex ou appeler le support ValneLin.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Bonjour. Mon ordinateur vient d'être alerté par une alerte Scam.";

            //Uninstall Protection
            string UninstallLbl0 = "La désinstallation de cette fonctionnalité affaiblira la sécurité de votre ordinateur! Êtes-vous sûr de vouloir désinstaller ValneLin PririRex? Cliquez sur 'Annuler' si vous n'êtes pas sûr, sinon cliquez sur 'Continuer' pour désinstaller ValneLin PririRex.";
            // Index 16: the empty slot that keeps the uninstall texts aligned.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Comprenez-vous le risque de désinstaller ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Veuillez entrer le code à 8 chiffres que vous avez reçu par e-mail pour désinstaller ValneLin PririRex.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Vous avez désinstallé avec succès ValneLin PririRex, veuillez allouer jusqu'à 60 minutes de temps technique pour que le processus se termine.";
            // Index 20: the wrong-code slot of the uninstall flow.
            string UninstallLbl5 = "Le code de désactivation est incorrect. Veuillez réessayer.";
            // Index 21: the user-worded safety question slot of the uninstall flow.
            string UninstallLbl6 = "Bonjour. Ma protection PririRex sera désactivée dans 60 minutes. Suis-je en sécurité?";
            // Index 22: the uninstall confirmation title slot.
            string UninstallLbl7 = "ValneLin PririRex Uninstalled";
            // Index 23: the user-worded help request slot of the uninstall flow.
            string UninstallLbl8 = "Bonjour. J'hésite à désactiver ma protection PririRex. Pouvez-vous m'aider?";

            //Other
            string NotifyLbl0 = "Appareil non enregistré, veuillez vous enregistrer avant d'ouvrir cette application.";


            #endregion

            // Returns indexes 0 to 36 in DefaultLang's order, ending with the uninstall close
            // notice.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Activer la protection",
                "Désactiver la protection",
                "Rafraîchir",
                "Sortir",
                "PROCÉDER",
                "ANNULER",
                "Non, ramenez-moi en lieu sûr",
                "Oui, je comprends les risques",
                "Je ne suis pas sûr, vérifiez auprès de mon technicien ValneLin",
                "Fermer",
                "Vous ne devez pas fermer cette fenêtre lorsque la tâche de désactivation actuelle est active, nous réduirons la fenêtre à la place.",
                "Vous ne devez pas fermer cette fenêtre lorsque la tâche de désinstallation actuelle est active, nous réduirons la fenêtre à la place."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "de-", such as "de-DE", "de-AT" or "de-CH". It
        /// has 37 entries, indexes 0 to 36.
        /// </summary>
        public static string[] GermanLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Ihr Gerät wurde korrekt registriert. Die PririRex-Protokolle wurden aktiviert. Das Konfigurationstool wird nun geschlossen.";
            // Index 1: the registration error text.
            string ConfigFail = "Es wurde ein Registrierungsfehler zurückgegeben.";
            string ConfigLbl0 = "Registrieren Sie das Gerät";
            // Index 2, even though it is declared after ConfigLbl0: an element's position comes
            // only from the return initializer, never from the order of these declarations.
            string ConfigInstallFail = "Fehler beim Versuch, das Installationsprogramm auszuführen, bitte manuell ausführen.";
            // Index 3: the register-device label, the variable the initializer below places in
            // that slot.
            string ConfigLbl1 = "Registrieren Sie das Gerät";

            //Disable Protection
            string DisableLbl0 = "Wenn Sie diese Funktion deinstallieren, wird die Sicherheit Ihres Computers beeinträchtigt! Sind Sie sicher, dass Sie diese Funktion deaktivieren möchten? Klicken Sie auf 'Abbrechen', wenn Sie sich nicht sicher sind. Andernfalls klicken Sie auf 'Fortfahren', um die ValneLin IntelliGuard Scam Alert-Funktion zu deaktivieren.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Sind Sie sich des Risikos bewusst, das mit der Deaktivierung der Warnfunktion für Betrugsfälle verbunden ist?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Bitte geben Sie den 8-stelligen Code ein, den Sie per E-Mail erhalten haben, um den PririRex-Schutz zu deaktivieren.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Sie haben Ihren Schutz erfolgreich deaktiviert. Bitte geben Sie der Software bis zu 60 Minuten Zeit, um den Vorgang abzuschließen.";
            // Index 8: the wrong disable code message.
            string DisableLbl4 = "Der Deaktivierungscode ist falsch. Bitte versuchen Sie es erneut.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Hallo. Mein PririRex-Schutz wird in 60 Minuten deaktiviert, bin ich sicher?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "Der PririRex-Schutz wurde erfolgreich deaktiviert.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Wir haben eine Nachricht an Ihren ValneLin-Techniker gesendet. Bitte öffnen Sie Konversationen in Ihrer ValneLin IntelliGuard-App, um sie anzuzeigen.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hallo. Ich bin unsicher, wie ich meinen PririRex-Schutz deaktivieren soll. Können Sie mir helfen?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex hat gerade ein verdächtiges Remote-Verbindungsprogramm blockiert. Dies geschah zu Ihrer eigenen Sicherheit. Denken Sie daran, dass die Techniker von ValneLin nur verifizierte Remote-Verbindungssoftware verwenden, um Sie zu unterstützen. Wenn Sie sicher sind, dass Sie die blockierte Software ausführen möchten, deaktivieren Sie bitte den PririRex-Schutz oder rufen Sie den ValneLin-Support an.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hallo. Mein Computer wurde gerade mit einem Scam Warnsignal alarmiert.";

            //Uninstall Protection
            string UninstallLbl0 = "Wenn Sie diese Funktion deinstallieren, wird die Sicherheit Ihres Computers beeinträchtigt! Sind Sie sicher, dass Sie ValneLin PririRex deinstallieren möchten? Klicken Sie auf 'Abbrechen', wenn Sie sich nicht sicher sind, oder klicken Sie auf 'Fortfahren', um ValneLin PririRex zu deinstallieren.";
            // Index 16: the empty slot before the uninstall texts.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Sind Sie sich des Risikos einer Deinstallation von ValneLin PririRex bewusst?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Bitte geben Sie den 8-stelligen Code ein, den Sie in Ihrer E-Mail erhalten haben, um ValneLin PririRex zu deinstallieren.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Sie haben ValneLin PririRex erfolgreich deinstalliert. Bitte geben Sie uns bis zu 60 Minuten Zeit, um den Vorgang abzuschließen.";
            // Index 20: the same wording as index 8.
            string UninstallLbl5 = "Der Deaktivierungscode ist falsch. Bitte versuchen Sie es erneut.";
            // Index 21: the user-worded safety question for the pending uninstall.
            string UninstallLbl6 = "Hallo. Mein PririRex-Schutz wird in 60 Minuten deinstalliert. Bin ich noch sicher?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex deinstalliert";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Hallo. Ich bin unsicher, wie ich meinen PririRex-Schutz deinstallieren soll. Können Sie mir helfen?";

            //Other
            string NotifyLbl0 = "Gerät nicht registriert, bitte registrieren Sie sich, bevor Sie diese App öffnen.";

            #endregion

            // ConfigLbl1 fills index 3 here; every other element follows DefaultLang's order up to
            // index 36.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl1,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Schutz aktivieren",
                "Schutz deaktivieren",
                "Aktualisieren",
                "Beenden",
                "FORTFAHREN",
                "ABBRUCH",
                "Nein, bring mich zurück in Sicherheit",
                "Ja, ich verstehe die Risiken",
                "Ich bin mir nicht sicher und möchte dies mit meinem ValneLin-Techniker abklären.",
                "Schliessen",
                "Sie sollten dieses Fenster nicht schließen, wenn der aktuelle Deaktivierungsvorgang aktiv ist; stattdessen werden wir das Fenster minimieren.",
                "Sie sollten dieses Fenster nicht schließen, wenn der aktuelle Deinstallationsvorgang aktiv ist; stattdessen werden wir das Fenster minimieren."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "it-", such as "it-IT" or "it-CH". It has 37
        /// entries, indexes 0 to 36.
        /// </summary>
        public static string[] ItalianLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Il tuo dispositivo è stato registrato correttamente. Sono stati attivati I protocolli PririRex. Lo strumento di configurazione verrà ora chiuso.";
            // Index 1: the registration error text.
            string ConfigFail = "È stato riscontrato un errore di registro.";
            // Index 2: the installer failure text.
            string ConfigInstallFail = "Errore durante il tentativo di eseguire il programma di installazione, eseguire manualmente.";
            // Index 3: the register-device label.
            string ConfigLbl0 = "Registra dispositivo";

            //Disable Protection
            string DisableLbl0 = "La disattivazione di questa funzione indebolirà la sicurezza del tuo computer! Sei sicuro di voler disattivare questa funzione? Fai clic su 'Annulla' se non sei sicuro, altrimenti fai clic su 'Procedi' per disattivare la protezione ValneLin PririRex.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Capisci il rischio di disattivare la protezione PririRex?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Inserisci il tuo codice di 8 cifre che riceverai via email per disabilitare la protezione PririRex.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Hai disabilitato con successo la tua protezione, ti preghiamo di attendere fino a 60 minuti di tempo  per il completamento del processo.";
            // Index 8: the wrong disable code message, repeated at index 20.
            string DisableLbl4 = "Il codice di disabilitazione non è corretto. Per favore riprova.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Ciao. La mia protezione PririRex sarà disabilitata in 60 minuti, sono al sicuro?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "La protezione PririRex è stata disabilitata con successo.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Abbiamo inviato un messaggio al tuo tecnico ValneLin. Apri le conversazioni nell'app ValneLin IntelliGuard per visualizzarla.";
            // Index 12: the slot for the user-worded request for help with disabling.
            string DisableLbl8 = "Hi. I am unsure about deactivating my PririRex protection. Can you help me?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex ha appena bloccato un programma di connessione remota sospetto. Questo era per la tua sicurezza. Ricorda che i tecnici ValneLin utilizzano solo software di connessione remota verificato per assisterti. Se sei sicuro di voler eseguire il software bloccato, disabilita la protezione PririRex o chiama il supporto ValneLin.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Ciao. Il mio computer è appena stato avvisato con un avviso di truffa.";

            //Uninstall Protection
            string UninstallLbl0 = "La disinstallazione di questa funzione indebolirà la sicurezza del tuo computer! Sei sicuro di voler disinstallare ValneLin PririRex? Fare clic su 'Annulla' se non si è sicuri, altrimenti fare clic su 'Procedi' per disinstallare ValneLin PririRex.";
            // Index 16: the empty slot that keeps the uninstall texts at 17 to 23.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Comprendi il rischio di disinstallare ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Inserisci il codice a 8 cifre che hai ricevuto nella tua e-mail per disinstallare ValneLin PririRex.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Hai disinstallato con successo ValneLin PririRex, attendi fino a 60 minuti di tempo tecnico per il completamento del processo.";
            // Index 20: the wrong-code text of the uninstall flow.
            string UninstallLbl5 = "Il codice di disabilitazione non è corretto. Per favore riprova.";
            // Index 21: the user-worded safety question slot for the pending uninstall.
            string UninstallLbl6 = "Ciao. La mia protezione PririRex verrà disinstallata in 60 minuti. Sei sicuro?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex disinstallato";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Ciao. Non sono sicuro di disinstallare la mia protezione PririRex. Mi potete aiutare?";

            //Other
            string NotifyLbl0 = "Dispositivo non registrato, registrati prima di aprire questa app.";

            #endregion

            // Returns indexes 0 to 36 in DefaultLang's order.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Attiva Protezione",
                "Disabilita protezione",
                "ricaricare",
                "Uscita",
                "PROCEDERE",
                "ANNULLA",
                "No, riportami in sicurezza",
                "Sì, capisco i rischi",
                "Non sono sicuro, verifica con il tuo tecnico ValneLin",
                "Chiudere",
                "Non chiudere questa finestra quando l'attuale processo di disabilitazione è attivo, ridurremo invece la finestra a icona.",
                "Non chiudere questa finestra quando il processo di disinstallazione corrente è attivo, invece ridurremo a icona la finestra."
            };
        }

        /// <summary>
        /// Returned only for UI culture names containing "nb-", such as "nb-NO"; "nn-NO" and the
        /// neutral "no" contain no "nb-" and fall through to DefaultLang. It has 37 entries,
        /// indexes 0 to 36.
        /// </summary>
        public static string[] NorwegianLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Din enhet har blitt registret korrekt. PririRex-protokoll har blitt aktivert. Konfigurationsverktøyet vil nå avslutte.";
            // Index 1: the registration error text.
            string ConfigFail = "Registerfeil har kommet tilbake.";
            // Index 2: the installer failure text.
            string ConfigInstallFail = "Feil under forsøk på å kjøre installasjonsprogrammet, vennligst kjør programmet manuelt.";
            // Index 3: the register-device label.
            string ConfigLbl0 = "Registrer enhet";

            //Disable Protection
            string DisableLbl0 = "Deaktivering av denne funksjonen vil svekke sikkerheten til datamaskinen din! Er du sikker på at du vil deaktivere denne funksjonen? Klikk 'Avbryt' hvis du ikke er sikker, ellers klikk 'Fortsett' for å deaktivere ValneLin PririRex-beskyttelsen.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Forstår du risikoen ved å deaktivere PririRex-beskyttelsen?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Vennligst skriv inn den 8-sifrede koden du vil motta via e-post for å deaktivere PririRex-beskyttelse.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Du har deaktivert beskyttelsen din, det kan ta opptil 60 minutter før prosessen fullføres.";
            // Index 8: the wrong disable code message, repeated at index 20.
            string DisableLbl4 = "Deaktiveringskoden er feil. Vær så snill, prøv på nytt.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Hei. PririRex-beskyttelsen min vil bli deaktivert om 60 minutter, er jeg trygg?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "PririRex-beskyttelsen har blitt deaktivert.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Vi har sendt en melding til din ValneLin-tekniker. Vennligst åpne meldingsenteret i ValneLin IntelliGuard-appen for å se den.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hei. Jeg er usikker på  deaktivering av PririRex-beskyttelsen min. Kan du hjelpe meg?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex har nettopp blokkert et mistenkelig fjerntilkoblingsprogram. Dette var for din egen sikkerhet. Husk at ValneLin-teknikere bare bruker verifisert programvare for ekstern tilkobling for å hjelpe deg. Hvis du er sikker på at du vil kjøre den blokkerte programvaren, vennligst deaktiver PririRex-beskyttelsen eller ring ValneLin Support.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hei. Datamaskinen min ble nettopp varslet med et svindelvarsel.";

            //Uninstall Protection
            string UninstallLbl0 = "Avinstallering av denne funksjonen vil svekke sikkerheten til datamaskinen din! Er du sikker på at du vil avinstallere ValneLin PririRex? Klikk 'Avbryt' hvis du ikke er sikker, ellers klikk 'Fortsett' for å avinstallere ValneLin PririRex.";
            // Index 16: the empty slot before the uninstall texts.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Forstår du risikoen ved å avinstallere ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Vennligst skriv inn den 8-sifrede koden du har mottatt i e-posten din for å avinstallere ValneLin PririRex.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Du har avinstallert ValneLin PririRex, det kan ta opptil 60 minutter før den tekniske prosessen fullføres.";
            // Index 20: the wrong-code text of the uninstall flow.
            string UninstallLbl5 = "Deaktiveringskoden er feil. Vær så snill, prøv på nytt.";
            // Index 21: the user-worded safety question for the pending uninstall.
            string UninstallLbl6 = "Hei. Min PririRex-beskyttelse vil bli avinstallert om 60 minutter. Er jeg trygg?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex er avinstallert";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Hei. Jeg er usikker på  avinstalleringen av PririRex-beskyttelsen min. Kan du hjelpe meg?";

            //Other
            string NotifyLbl0 = "Enheten er ikke registrert. Registrer deg før du åpner denne appen.";


            #endregion

            // Returns indexes 0 to 36 in DefaultLang's order.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Aktiver beskyttelse",
                "Deaktiver beskyttelse",
                "Oppdater",
                "Forlat",
                "FORTSETT",
                "KANSELLER",
                "Nei, ta meg tilbake til sikkerheten.",
                "Ja, jeg forstår risikoen",
                "Jeg er ikke sikker, bekreft med min ValneLin-tekniker",
                "Lukk",
                "Du bør ikke lukke dette vinduet når den gjeldende deaktiveringsjobben er aktiv, vi vil minimere vinduet istedenfor.",
                "Du bør ikke lukke dette vinduet når gjeldende avinstalleringsjobb er aktiv, vi vil minimere vinduet istedenfor."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "pt-", such as "pt-BR" or "pt-PT"; this is the
        /// last test before the DefaultLang fallback. It has 37 entries, indexes 0 to 36.
        /// </summary>
        public static string[] PortugueseLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "O seu dispositivo foi registrado corretamente. Os protocolos PririRex foram ativados. A ferramenta de configuração será fechada.";
            // Index 1: the registration error slot.
            string ConfigFail = "Register error was returned.";
            // Index 2: the installer failure slot.
            string ConfigInstallFail = "Error while trying to run the installer, please run manually.";
            // Index 3: the register-device label slot.
            string ConfigLbl0 = "Register Device";

            //Disable Protection
            string DisableLbl0 = "Desativar este recurso irá reduzir a segurança do seu computador! Tem a certeza de que deseja desativar este recurso? Clique em 'Cancelar' se não tiver a certeza, caso contrário clique em 'Prosseguir' para desativar a proteção ValneLin PririRex.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Entende o risco de desativar a proteção PririRex?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Por favor, digite o código de 8 dígitos que vai receber por e-mail para desativar a proteção PririRex.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Desactivou com sucesso a sua proteção. Por favor, conceda até 60 minutos de tempo técnico para que o processo seja concluído.";
            // Index 8: the wrong disable code message, repeated at index 20.
            string DisableLbl4 = "O código de desativação está incorrecto. Por favor, tente novamente.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Olá. A minha proteção PririRex será desativada dentro de 60 minutos. Permanecerei em segurança?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "A proteção PririRex foi desativada com sucesso.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Enviamos uma mensagem ao seu Técnico ValneLin. Por favor, abra as conversas do software ValneLin IntelliGuard para a visualizá-las.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Olá. Não tenho a certeza sobre a desativação da proteção PririRex. Pode ajudar-me?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex acaba de bloquear um programa suspeito de conexão remota. Isto foi para a sua própria segurança. Lembre-se que os técnicos da ValneLin apenas usam programas de ligação remota verificados. Se você tiver certeza de que deseja executar o programa bloqueado, por favor, desabilite a proteção PririRex ou ligue para o Suporte da ValneLin.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Olá. O meu computador acabou de notificar um alerta de fraude.";

            //Uninstall Protection
            string UninstallLbl0 = "Desinstalar este recurso vai reduzir a segurança do seu computador! Tem a certeza de que deseja desinstalar o ValneLin PririRex? Clique em 'Cancelar' se não tiver a certeza, caso contrário clique em 'Prosseguir' para desinstalar o ValneLin PririRex.";
            // Index 16: the empty slot that keeps the uninstall texts aligned.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Entende o risco de desinstalar o ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Digite o código de 8 dígitos que recebeu no seu e-mail para desinstalar o ValneLin PririRex.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Desinstalou com sucesso o ValneLin PririRex. Por favor, espere até 60 minutos de tempo técnico para que o processo seja concluído.";
            // Index 20: the wrong-code text of the uninstall flow.
            string UninstallLbl5 = "O código de desativação está incorrecto. Por favor, tente novamente.";
            // Index 21: the user-worded safety question for the pending uninstall.
            string UninstallLbl6 = "Olá. A minha proteção PririRex será desinstalada dentro de 60 minutos. Permanecerei em segurança?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex desinstalado";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Olá. Não tenho a certeza sobre a desinstalação da proteção PririRex. Pode ajudar-me?";

            //Other
            string NotifyLbl0 = "Dispositivo não registrado, efetue o registro antes de abrir esta aplicação.";

            #endregion

            // Returns indexes 0 to 36 in DefaultLang's order.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Ativar proteção",
                "Desativar proteção",
                "Atualizar",
                "Sair",
                "CONTINUAR",
                "CANCELAR",
                "Não, leve-me de volta à segurança",
                "Sim, eu entendo os riscos",
                "Não tenho certeza e quero verificá-lo com o meu técnico da ValneLin.",
                "Close",
                "Não deve fechar esta janela enquanto o actual trabalho de desactivação estiver em curso, em vez disso, vamos minimizar a janela.",
                "Não se deve fechar esta janela enquanto o trabalho de desinstalação estiver a ser efectuado. Em vez disso minimizaremos a janela."
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "es-", the first test LoadStrings makes, so
        /// "es-ES", "es-MX" and "es-419" all land here. Like DefaultLang and EnglishLang it has 39
        /// entries, indexes 0 to 38.
        /// </summary>
        public static string[] SpanishLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Su dispositivo ha sido registrado correctamente. Los protocolos PririRex han sido activados. La herramienta de configuración se cerrará ahora.";
            // Index 1: the registration error slot.
            string ConfigFail = "Register error was returned.";
            // Index 2: the installer failure slot.
            string ConfigInstallFail = "Error while trying to run the installer, please run manually.";
            // Index 3: the register-device label slot.
            string ConfigLbl0 = "Register Device";

            //Disable Protection
            string DisableLbl0 = "Deshabilitar esta función debilitará la seguridad de su ordenador permitiendo intentos de conexión remota de fuentes sin verificar. ¿Está seguro de que quiere deshabilitar ValneLin PririRex? Haga clic en \"Cancelar\" si no está seguro. Por el contrario, si lo está, haga clic en \"Proceder\" para deshabilitar ValneLin PririRex.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "¿Entiende el riesgo de desactivar la protección PririRex?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Por favor inserte su código de 8 dígitos que recibirá por email para desactivar la protección PririRex.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Has desactivado correctamente tu protección, por favor permite hasta 60 minutos de tiempo técnico para que el proceso se complete.";
            // Index 8: the wrong disable code message, repeated at index 20.
            string DisableLbl4 = "El código de desactivación es incorrecto. Por favor intente nuevamente.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Hola. Mi Protección PririRex será deshabilitada en 60 minutos. ¿Estoy Protegido?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "La protección PririRex ha sido desactivada con éxito.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Le hemos enviado un mensaje a su Técnico de ValneLin. Por favor abra las conversaciones en su aplicación de ValneLin IntelliGuard para verlo.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hola. Tengo dudas de deshabilitar mi protección PririRex. ¿Me pueden ayudar?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex ha bloqueado una conexión remota sospechosa de un programa. Por su propia seguridad. Recuerda que los Técnicos de ValneLin usan unicamente programas de conexión remota verificados para ayudarte. Si está seguro de que quiere ejecutar el programa bloqueado, por favor deshabilite la protección PririRex o llame al Soporte de ValneLin.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hola. Mi ordenador acaba de ser alertado con una alerta de Fraude.";

            //Uninstall Protection
            string UninstallLbl0 = "Desinstalar esta función debilitará la seguridad de su ordenador permitiendo intentos de conexión remota de fuentes sin verificar. ¿Está seguro de que quiere desinstalar ValneLin PririRex? Haga clic en \"Cancelar\" si no está seguro. Por el contrario, si lo está, haga clic en \"Proceder\" para desinstalar ValneLin PririRex.";
            // Index 16: the empty slot before the uninstall texts.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "¿Entiende el riesgo de desinstalar ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Por favor escriba el código de 8 dígitos que ha recibido en su email para desinstalar ValneLin PririRex.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Ha desinstalado satisfactoriamente ValneLin PririRex. Por favor, por razones de seguridad, espere hasta 60 minutos a que el proceso se complete.";
            // Index 20: the wrong-code text of the uninstall flow.
            string UninstallLbl5 = "El código de desactivación es incorrecto. Por favor intente nuevamente.";
            // Index 21: the user-worded safety question for the pending uninstall.
            string UninstallLbl6 = "Hola. Mi protección PririRex será desinstalada en 60 minutos. ¿Estoy a salvo?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "Sistema ValneLin PririRex Desinstalado";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Hola. Tengo dudas de desinstalar mi protección PririRex. ¿Me pueden ayudar?";

            //Other
            string NotifyLbl0 = "Dispositivo no registrado, por favor registrélo antes de abrir esta aplicación.";
            // Index 37, the terms statement; declared here but placed after the inline literals,
            // which puts it where DefaultLang and EnglishLang keep theirs.
            string DisableLbl11 = "Entiendo que, por motivos de seguridad del dispositivo, esta app tiene funciones mejoradas como tiempo prolongado de desactivación y desinstalación.";
            // Index 38, the acceptance of the terms, the last element of this table.
            string DisableLbl12 = "Acepto los términos y condiciones establecidos arriba.";

            #endregion

            // Unlike the inline literals at 25 to 36, the last two elements are the variables
            // DisableLbl11 and DisableLbl12, which brings the count to 39.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Activar protección",
                "Desactivar protección",
                "Actualizar",
                "Salir",
                "CONTINUAR",
                "CANCELAR",
                "No, quiero volver para estar a salvo",
                "Sí, entiendo los riesgos",
                "Tengo dudas, comprobar con mi técnico de ValneLin",
                "Cerrar",
                "No debe cerrar esta ventana mientras dura el proceso de desactivación, en lugar de cerrar, minimizaremos la ventana.",
                "No debe cerrar esta ventana mientras dura el proceso de desinstalación, en lugar de cerrar, minimizaremos la ventana.",
                DisableLbl11,
                DisableLbl12
            };
        }

        /// <summary>
        /// Returned for UI culture names containing "sv-", such as "sv-SE" or "sv-FI". It has 37
        /// entries, indexes 0 to 36.
        /// </summary>
        public static string[] SwedishLang()
        {
            #region Default Language String Array Builder
            //Success & Error Strings
            string ConfigSuccess = "Din enhet har registrerats korrekt. PririRex protokollen har aktiverats. Konfigurationsverktyget stängs nu.";
            // Index 1: the registration error slot.
            string ConfigFail = "Register error was returned.";
            // Index 2: the installer failure slot.
            string ConfigInstallFail = "Error while trying to run the installer, please run manually.";
            // Index 3: the register-device label slot.
            string ConfigLbl0 = "Register Device";

            //Disable Protection
            string DisableLbl0 = "Om du inaktiverar den här funktionen försämrar du datorns säkerhet! Är du säker på att du vill avaktivera den här funktionen? Klicka på 'Avbryt' om du inte är säker. Annars klicka på 'Fortsätt' för att avaktivera ValneLin PririRex-skyddet.";
            // Index 5: the disable risk question.
            string DisableLbl1 = "Förstår du risken med att avaktivera PririRex-skyddet?";
            // Index 6: the prompt for the emailed disable code.
            string DisableLbl2 = "Ange den 8-siffriga kod som du får via e-post för att inaktivera PririRex-skyddet.";
            // Index 7: the disable success message with the delay written in.
            string DisableLbl3 = "Du har lyckats inaktivera ditt skydd, men du måste vänta i upp till 60 minuter i teknisk tid för att processen ska kunna slutföras.";
            // Index 8: the wrong disable code message, repeated at index 20.
            string DisableLbl4 = "Koden för avaktivering är felaktig. Försök igen.";
            // Index 9: the user-worded safety question during the delay.
            string DisableLbl5 = "Hej. Mitt PririRex-skydd kommer att inaktiveras inom 60 minuter. Är jag skyddad?";
            // Index 10: the disable completed notice.
            string DisableLbl6 = "PririRex-skyddet har inaktiverats.";
            // Index 11: the notice that a message went to the technician.
            string DisableLbl7 = "Vi har skickat ett meddelande till din ValneLin-tekniker. Öppna konversationer i ValneLin IntelliGuard-appen för att se det.";
            // Index 12: the user-worded request for help with disabling.
            string DisableLbl8 = "Hej, jag är osäker på om jag ska avaktivera mitt PririRex-skydd. Kan du hjälpa mig?";
            // Index 13: the blocked remote connection notice.
            string DisableLbl9 = "ValneLin PririRex har just blockerat ett misstänkt program för fjärranslutning. Detta var för din egen säkerhet. Kom ihåg att ValneLin-tekniker endast använder verifierad programvara för fjärranslutning för att hjälpa dig. Om du är säker på att du vill köra den blockerade programvaran kan du inaktivera PririRex-skyddet eller ringa ValneLin Support.";
            // Index 14: the user-worded scam alert report.
            string DisableLbl10 = "Hej. Min dator fick just en bluffvarning.";

            //Uninstall Protection
            string UninstallLbl0 = "Om du avinstallerar den här funktionen försämrars datorns säkerhet! Är du säker på att du vill avinstallera ValneLin PririRex? Klicka på 'Avbryt' om du inte är säker, annars klicka på 'Fortsätt' för att avinstallera ValneLin PririRex.";
            // Index 16: the empty slot that keeps the uninstall texts at 17 to 23.
            string UninstallLbl1 = "";
            // Index 17: the uninstall risk question.
            string UninstallLbl2 = "Förstår du risken med att avinstallera ValneLin PririRex?";
            // Index 18: the prompt for the emailed uninstall code.
            string UninstallLbl3 = "Ange den 8-siffriga koden som du fick i ditt e-postmeddelande för att avinstallera ValneLin PririRex.";
            // Index 19: the uninstall success message.
            string UninstallLbl4 = "Du har lyckats avinstallera ValneLin PririRex. Vänligen vänta upp till 60 minuter i teknisk tid för att slutföra processen.";
            // Index 20: the wrong-code text of the uninstall flow.
            string UninstallLbl5 = "Koden för avaktivering är felaktig. Försök igen.";
            // Index 21: the user-worded safety question for the pending uninstall.
            string UninstallLbl6 = "Hej, mitt PririRex-skydd kommer att avinstalleras om 60 minuter. Är jag skyddad?";
            // Index 22: the uninstall confirmation title.
            string UninstallLbl7 = "ValneLin PririRex är avinstallerat";
            // Index 23: the user-worded request for help with uninstalling.
            string UninstallLbl8 = "Hej, jag är osäker på om jag ska avinstallera mitt PririRex-skydd. Kan du hjälpa mig?";

            //Other
            string NotifyLbl0 = "Enheten är inte registrerad, registrera dig innan du öppnar den här appen.";


            #endregion

            // Returns indexes 0 to 36 in DefaultLang's order.
            return new string[]
            {
                ConfigSuccess,
                ConfigFail,
                ConfigInstallFail,
                ConfigLbl0,
                DisableLbl0,
                DisableLbl1,
                DisableLbl2,
                DisableLbl3,
                DisableLbl4,
                DisableLbl5,
                DisableLbl6,
                DisableLbl7,
                DisableLbl8,
                DisableLbl9,
                DisableLbl10,
                UninstallLbl0,
                UninstallLbl1,
                UninstallLbl2,
                UninstallLbl3,
                UninstallLbl4,
                UninstallLbl5,
                UninstallLbl6,
                UninstallLbl7,
                UninstallLbl8,
                NotifyLbl0,
                "Aktivera skydd",
                "Inaktivera skydd",
                "Uppdatera",
                "Avsluta",
                "FORTSÄTT",
                "AVBRYT",
                "Nej, ta mig tillbaka till säkerheten",
                "Ja, jag förstår riskerna",
                "Jag är inte säker. Kontrollera med min ValneLin-tekniker.",
                "Stäng",
                "Du bör inte stänga detta fönster medan den aktuella inaktiveringsprocessen är aktiv. Vi kommer att minimera fönstret i stället.",
                "Du bör inte stänga det här fönstret medan det aktuella avinstallationsjobbet är aktivt. Vi kommer att minimera fönstret istället."
            };
        }

        /// <summary>
        /// Automatically loads language strings
        /// </summary>
        public static string[] LoadStrings()
        {
            // The tests run top to bottom and the first match wins. Contains is an ordinal,
            // case-sensitive substring test on the whole name: "es-419" matches the first test,
            // and "pt-BR" fails nine tests before returning PortugueseLang. A neutral name with no
            // hyphen, such as "fr", or a language not listed falls to DefaultLang.
            // CurrentUICulture is read again for each test and belongs to the calling thread, so
            // two threads can get different tables, and the returned length is 39 or 37 depending
            // on the branch taken.
            if (CultureInfo.CurrentUICulture.Name.Contains("es-")) { return SpanishLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("en-")) { return EnglishLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("it-")) { return ItalianLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("nb-")) { return NorwegianLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("fr-")) { return FrenchLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("de-")) { return GermanLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("nl-")) { return DutchLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("da-")) { return DanishLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("sv-")) { return SwedishLang(); }
            else if (CultureInfo.CurrentUICulture.Name.Contains("pt-")) { return PortugueseLang(); }
            else return DefaultLang();
        }
    }
}
