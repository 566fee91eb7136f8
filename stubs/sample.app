# Stand-in app catalogue entry, naming the two stand-in plugins.
KEY sample
NAME Sample app
DESCRIPTION Runs the echo thread and the console service.
PLUGIN echo
PLUGIN console
MAXINSTANCES 1
AUTOSTART 1
