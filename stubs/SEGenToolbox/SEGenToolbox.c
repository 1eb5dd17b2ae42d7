/* Stand-in for SEGenToolbox.dll, the vendor's native helper library (salted SHA-256 hashes and random
   strings for the device login), which can't be had here. The start of MelbeZo and of the IED
   Configurator (050's InitClass) loads it from the program folder and keeps it loaded; none of its
   functions is called there, so the library holds none. */
