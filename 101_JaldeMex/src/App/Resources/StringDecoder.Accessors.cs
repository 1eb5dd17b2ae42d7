namespace App.Resources
{
    /// <summary>
    /// The accessors the program's files call. Their strings belong to the hidden table, whose
    /// encoded bytes and span layout are not part of the code: nothing here decodes. Each accessor
    /// returns only its own cache slot (from slot 375 on, after the entries of StringDecoder.cs),
    /// which stays null until whoever loads the strings fills it.
    /// </summary>
    sealed internal partial class StringDecoder
    {
        internal const int FirstNamedEntry = 375;
        internal const int NamedEntryCount = 210;

        static StringDecoder()
        {
            Entries = new string[FirstNamedEntry + NamedEntryCount];
        }

        public static string GetEntry135()
        {
            return Entries[375];
        }

        public static string GetEntry136()
        {
            return Entries[376];
        }

        public static string GetEntry137()
        {
            return Entries[377];
        }

        public static string GetEntry196()
        {
            return Entries[378];
        }

        public static string GetEntry266()
        {
            return Entries[379];
        }

        public static string GetEntry267()
        {
            return Entries[380];
        }

        public static string GetEntry268()
        {
            return Entries[381];
        }

        public static string GetEntry269()
        {
            return Entries[382];
        }

        public static string GetEntry270()
        {
            return Entries[383];
        }

        public static string GetEntry699()
        {
            return Entries[384];
        }

        public static string GetEntry700()
        {
            return Entries[385];
        }

        public static string GetEntry701()
        {
            return Entries[386];
        }

        public static string GetEntry702()
        {
            return Entries[387];
        }

        public static string GetEntry703()
        {
            return Entries[388];
        }

        public static string GetEntry704()
        {
            return Entries[389];
        }

        public static string GetEntry705()
        {
            return Entries[390];
        }

        public static string GetEntry706()
        {
            return Entries[391];
        }

        public static string GetEntry713()
        {
            return Entries[392];
        }

        public static string GetEntry742()
        {
            return Entries[393];
        }

        public static string GetEntry767()
        {
            return Entries[394];
        }

        public static string GetEntry768()
        {
            return Entries[395];
        }

        public static string GetEntry769()
        {
            return Entries[396];
        }

        public static string GetEntry770()
        {
            return Entries[397];
        }

        public static string GetEntry771()
        {
            return Entries[398];
        }

        public static string GetEntry772()
        {
            return Entries[399];
        }

        public static string GetEntry773()
        {
            return Entries[400];
        }

        public static string GetEntry774()
        {
            return Entries[401];
        }

        public static string GetEntry775()
        {
            return Entries[402];
        }

        public static string GetEntry776()
        {
            return Entries[403];
        }

        public static string GetEntry777()
        {
            return Entries[404];
        }

        public static string GetEntry778()
        {
            return Entries[405];
        }

        public static string GetEntry779()
        {
            return Entries[406];
        }

        public static string GetEntry780()
        {
            return Entries[407];
        }

        public static string GetEntry781()
        {
            return Entries[408];
        }

        public static string GetEntry782()
        {
            return Entries[409];
        }

        public static string TitleSeparator()
        {
            return Entries[410];
        }

        public static string aaa()
        {
            return Entries[411];
        }

        public static string ErrorValuePrefix()
        {
            return Entries[412];
        }

        public static string aac()
        {
            return Entries[413];
        }

        public static string aad()
        {
            return Entries[414];
        }

        public static string aae()
        {
            return Entries[415];
        }

        public static string aaf()
        {
            return Entries[416];
        }

        public static string aag()
        {
            return Entries[417];
        }

        public static string aah()
        {
            return Entries[418];
        }

        public static string aai()
        {
            return Entries[419];
        }

        public static string aaj()
        {
            return Entries[420];
        }

        public static string aak()
        {
            return Entries[421];
        }

        public static string aal()
        {
            return Entries[422];
        }

        public static string aam()
        {
            return Entries[423];
        }

        public static string aan()
        {
            return Entries[424];
        }

        public static string aao()
        {
            return Entries[425];
        }

        public static string aap()
        {
            return Entries[426];
        }

        public static string aaq()
        {
            return Entries[427];
        }

        public static string aar()
        {
            return Entries[428];
        }

        public static string aas()
        {
            return Entries[429];
        }

        public static string aat()
        {
            return Entries[430];
        }

        public static string aau()
        {
            return Entries[431];
        }

        public static string aav()
        {
            return Entries[432];
        }

        public static string aaw()
        {
            return Entries[433];
        }

        public static string aax()
        {
            return Entries[434];
        }

        public static string aay()
        {
            return Entries[435];
        }

        public static string aaz()
        {
            return Entries[436];
        }

        public static string aba()
        {
            return Entries[437];
        }

        public static string abb()
        {
            return Entries[438];
        }

        public static string abc()
        {
            return Entries[439];
        }

        public static string abd()
        {
            return Entries[440];
        }

        public static string abe()
        {
            return Entries[441];
        }

        public static string abf()
        {
            return Entries[442];
        }

        public static string abg()
        {
            return Entries[443];
        }

        public static string abh()
        {
            return Entries[444];
        }

        public static string abi()
        {
            return Entries[445];
        }

        public static string abj()
        {
            return Entries[446];
        }

        public static string abk()
        {
            return Entries[447];
        }

        public static string abl()
        {
            return Entries[448];
        }

        public static string abm()
        {
            return Entries[449];
        }

        public static string ValueSeparator()
        {
            return Entries[450];
        }

        public static string abo()
        {
            return Entries[451];
        }

        public static string abp()
        {
            return Entries[452];
        }

        public static string abq()
        {
            return Entries[453];
        }

        public static string abr()
        {
            return Entries[454];
        }

        public static string abs()
        {
            return Entries[455];
        }

        public static string abt()
        {
            return Entries[456];
        }

        public static string abu()
        {
            return Entries[457];
        }

        public static string abv()
        {
            return Entries[458];
        }

        public static string abw()
        {
            return Entries[459];
        }

        public static string abx()
        {
            return Entries[460];
        }

        public static string aby()
        {
            return Entries[461];
        }

        public static string abz()
        {
            return Entries[462];
        }

        public static string aca()
        {
            return Entries[463];
        }

        public static string acb()
        {
            return Entries[464];
        }

        public static string acc()
        {
            return Entries[465];
        }

        public static string acd()
        {
            return Entries[466];
        }

        public static string ace()
        {
            return Entries[467];
        }

        public static string acf()
        {
            return Entries[468];
        }

        public static string ListProfileSection()
        {
            return Entries[469];
        }

        public static string ach()
        {
            return Entries[470];
        }

        public static string ack()
        {
            return Entries[471];
        }

        public static string acl()
        {
            return Entries[472];
        }

        public static string acm()
        {
            return Entries[473];
        }

        public static string acn()
        {
            return Entries[474];
        }

        public static string aco()
        {
            return Entries[475];
        }

        public static string acp()
        {
            return Entries[476];
        }

        public static string acq()
        {
            return Entries[477];
        }

        public static string SettingsProfileSection()
        {
            return Entries[478];
        }

        public static string acs()
        {
            return Entries[479];
        }

        public static string act()
        {
            return Entries[480];
        }

        public static string acu()
        {
            return Entries[481];
        }

        public static string acv()
        {
            return Entries[482];
        }

        public static string acw()
        {
            return Entries[483];
        }

        public static string acx()
        {
            return Entries[484];
        }

        public static string acy()
        {
            return Entries[485];
        }

        public static string acz()
        {
            return Entries[486];
        }

        public static string ada()
        {
            return Entries[487];
        }

        public static string adb()
        {
            return Entries[488];
        }

        public static string adc()
        {
            return Entries[489];
        }

        public static string ade()
        {
            return Entries[490];
        }

        public static string adf()
        {
            return Entries[491];
        }

        public static string adg()
        {
            return Entries[492];
        }

        public static string ado()
        {
            return Entries[493];
        }

        public static string adp()
        {
            return Entries[494];
        }

        public static string adq()
        {
            return Entries[495];
        }

        public static string adr()
        {
            return Entries[496];
        }

        public static string ads()
        {
            return Entries[497];
        }

        public static string adt()
        {
            return Entries[498];
        }

        public static string adu()
        {
            return Entries[499];
        }

        public static string adv()
        {
            return Entries[500];
        }

        public static string adw()
        {
            return Entries[501];
        }

        public static string adx()
        {
            return Entries[502];
        }

        public static string ady()
        {
            return Entries[503];
        }

        public static string adz()
        {
            return Entries[504];
        }

        public static string aea()
        {
            return Entries[505];
        }

        public static string aeb()
        {
            return Entries[506];
        }

        public static string aec()
        {
            return Entries[507];
        }

        public static string aed()
        {
            return Entries[508];
        }

        public static string aee()
        {
            return Entries[509];
        }

        public static string aef()
        {
            return Entries[510];
        }

        public static string aeh()
        {
            return Entries[511];
        }

        public static string aei()
        {
            return Entries[512];
        }

        public static string aej()
        {
            return Entries[513];
        }

        public static string aek()
        {
            return Entries[514];
        }

        public static string ael()
        {
            return Entries[515];
        }

        public static string aem()
        {
            return Entries[516];
        }

        public static string aen()
        {
            return Entries[517];
        }

        public static string aeo()
        {
            return Entries[518];
        }

        public static string aep()
        {
            return Entries[519];
        }

        public static string aeq()
        {
            return Entries[520];
        }

        public static string aet()
        {
            return Entries[521];
        }

        public static string aeu()
        {
            return Entries[522];
        }

        public static string aev()
        {
            return Entries[523];
        }

        public static string aew()
        {
            return Entries[524];
        }

        public static string aex()
        {
            return Entries[525];
        }

        public static string aey()
        {
            return Entries[526];
        }

        public static string aez()
        {
            return Entries[527];
        }

        public static string afa()
        {
            return Entries[528];
        }

        public static string afb()
        {
            return Entries[529];
        }

        public static string afc()
        {
            return Entries[530];
        }

        public static string afd()
        {
            return Entries[531];
        }

        public static string afe()
        {
            return Entries[532];
        }

        public static string NoMainWindowMessage()
        {
            return Entries[533];
        }

        public static string yb()
        {
            return Entries[534];
        }

        public static string yc()
        {
            return Entries[535];
        }

        public static string yd()
        {
            return Entries[536];
        }

        public static string ye()
        {
            return Entries[537];
        }

        public static string yf()
        {
            return Entries[538];
        }

        public static string yg()
        {
            return Entries[539];
        }

        public static string yh()
        {
            return Entries[540];
        }

        public static string yi()
        {
            return Entries[541];
        }

        public static string yj()
        {
            return Entries[542];
        }

        public static string yk()
        {
            return Entries[543];
        }

        public static string yl()
        {
            return Entries[544];
        }

        public static string ym()
        {
            return Entries[545];
        }

        public static string ManagementQueryErrorMessage()
        {
            return Entries[546];
        }

        public static string yo()
        {
            return Entries[547];
        }

        public static string yp()
        {
            return Entries[548];
        }

        public static string yq()
        {
            return Entries[549];
        }

        public static string yr()
        {
            return Entries[550];
        }

        public static string ys()
        {
            return Entries[551];
        }

        public static string yt()
        {
            return Entries[552];
        }

        public static string yu()
        {
            return Entries[553];
        }

        public static string yv()
        {
            return Entries[554];
        }

        public static string yw()
        {
            return Entries[555];
        }

        public static string yx()
        {
            return Entries[556];
        }

        public static string yy()
        {
            return Entries[557];
        }

        public static string yz()
        {
            return Entries[558];
        }

        public static string za()
        {
            return Entries[559];
        }

        public static string zb()
        {
            return Entries[560];
        }

        public static string zc()
        {
            return Entries[561];
        }

        public static string HardwareProfileSection()
        {
            return Entries[562];
        }

        public static string ze()
        {
            return Entries[563];
        }

        public static string zf()
        {
            return Entries[564];
        }

        public static string zg()
        {
            return Entries[565];
        }

        public static string zh()
        {
            return Entries[566];
        }

        public static string zi()
        {
            return Entries[567];
        }

        public static string zj()
        {
            return Entries[568];
        }

        public static string zk()
        {
            return Entries[569];
        }

        public static string zl()
        {
            return Entries[570];
        }

        public static string zm()
        {
            return Entries[571];
        }

        public static string zn()
        {
            return Entries[572];
        }

        public static string zo()
        {
            return Entries[573];
        }

        public static string zp()
        {
            return Entries[574];
        }

        public static string zq()
        {
            return Entries[575];
        }

        public static string GeneralProfileSection()
        {
            return Entries[576];
        }

        public static string HostnameValueName()
        {
            return Entries[577];
        }

        public static string zt()
        {
            return Entries[578];
        }

        public static string zu()
        {
            return Entries[579];
        }

        public static string zv()
        {
            return Entries[580];
        }

        public static string zw()
        {
            return Entries[581];
        }

        public static string zx()
        {
            return Entries[582];
        }

        public static string zy()
        {
            return Entries[583];
        }

        public static string zz()
        {
            return Entries[584];
        }
    }
}
