#!/bin/bash
# Builds Template and starts it under Mono, set up as an installer would set up this machine:
#   ./start.sh          starts the program (under Xvfb when there is no display)
#   ./start.sh test     builds and runs every test (more arguments go to dotnet test, e.g. --filter X)
set -e
cd "$(dirname "$0")"
root=$PWD

dotnet build src -nologo -v q

# The run-time resources, where the first run looks for them: Program Files (x86)\GalnoTor Systems\Resources,
# which is "/GalnoTor Systems/Resources" under Mono (there is no Program Files (x86) folder).
install -d "/GalnoTor Systems/Resources"
cp src/Resources/* "/GalnoTor Systems/Resources/"

# With no sound card, ALSA's null device lets My.Computer.Audio.Play return.
if [ ! -e /etc/asound.conf ] && [ ! -e "$HOME/.asoundrc" ] && [ ! -e /proc/asound/card0 ]; then
    echo 'pcm.!default { type null }' > "$HOME/.asoundrc"
fi

# The local mail service (stubs/mail-service) that stands in for the program's mail server.
export TEMPLATE_SMTP_SERVER=localhost
export TEMPLATE_MAIL_DIR="${TEMPLATE_MAIL_DIR:-/tmp/template-mail}"
export MAIL_SERVICE_CERT_DIR="${MAIL_SERVICE_CERT_DIR:-/tmp/template-mail-service}"
stubs/mail-service trust > /dev/null
if ! (exec 3<>/dev/tcp/127.0.0.1/587) 2> /dev/null; then
    mkdir -p "$TEMPLATE_MAIL_DIR"
    nohup stubs/mail-service "$TEMPLATE_MAIL_DIR" > /tmp/template-mail-service.log 2>&1 &
    for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/587) 2> /dev/null && break; sleep 0.2; done
fi

# The code writes its paths with backslashes; the browser stand-in (stubs/xdg-open) comes first on PATH.
export MONO_IOMAP=all
export PATH="$root/stubs:$PATH"

if [ "$1" = test ]; then
    xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test tests -nologo "${@:2}"
elif [ -n "$DISPLAY" ]; then
    exec mono src/bin/Debug/Template.exe
else
    exec xvfb-run -a -s "-screen 0 1280x1024x24" mono src/bin/Debug/Template.exe
fi
