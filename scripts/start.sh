#!/usr/bin/env bash
# Installs what is missing, starts MariaDB and the site with the sample data, prints the sign-in address.
set -u
cd "$(dirname "$0")/.."
source scripts/services.sh
start_services stubs/sample.sql || { stop_services; exit 1; }
echo "Sign in at http://127.0.0.1:8080/logout.aspx (e.g. StaffID 1, StaffRoleID 1, LangID 1, InvenID 1)."
echo "Stop with: bash -c 'source scripts/services.sh && stop_services'"
