#!/bin/sh
# ./run.sh NAME [args]: starts bin/NAME.exe under Mono with a site made from site/ (in .run/site)
# and a scratch registry (.run/registry) that points the product's keys at it.
root=$(cd "$(dirname "$0")" && pwd)
name=$1; shift
run=${RUN_DIR:-$root/.run}
mkdir -p "$run/site"
[ -d "$root/site" ] && cp -rn "$root/site/." "$run/site/"
key="$run/registry/LocalMachine/software/galtarix image products/ascent capture/3.0"
mkdir -p "$key"
# Kept between starts (installers add values to the key) once it names this run folder.
grep -qs ">$run/site<" "$key/values.xml" || cat > "$key/values.xml" <<XML
<values>
<value name="ServerPath" type="string">$run/site</value>
<value name="LocalPath" type="string">$run/site/Local</value>
<value name="ExePath" type="string">$root/bin</value>
</values>
XML
mkdir -p "$run/site/Local"
# Part 046 is set up as the SharePoint validation plug-in (008 loads its IFieldFactory from here).
plugin="$run/registry/LocalMachine/software/galtarix image products/validation plugins/sharepoint"
mkdir -p "$plugin"
cat > "$plugin/values.xml" <<XML
<values>
<value name="Assembly" type="string">$root/bin/Galtarix.SharePoint.Validation.dll</value>
</values>
XML
export MONO_IOMAP=all MONO_REGISTRY_PATH="$run/registry"
if [ -z "$DISPLAY" ]; then exec xvfb-run -a -n $((100 + $$ % 800)) mono "$root/bin/$name.exe" "$@"; fi
exec mono "$root/bin/$name.exe" "$@"
