# Local SMTP server for the HTML e-mail tests and the README's example: Debian's aiosmtpd on
# 127.0.0.1:<port>; each message it receives is written to <folder>/<n>.eml. Given a user and a
# password it asks for a login (AUTH LOGIN/PLAIN, without TLS) and refuses other credentials;
# without them it offers no login.
#   /usr/bin/python3 smtp_server.py <port> <folder> [<user> <password>]
import itertools, os, sys, threading
from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult

port, folder = int(sys.argv[1]), sys.argv[2]
credentials = (sys.argv[3], sys.argv[4]) if len(sys.argv) > 4 else None
numbers = itertools.count(1)
os.makedirs(folder, exist_ok=True)


class Handler:
    async def handle_DATA(self, server, session, envelope):
        with open(os.path.join(folder, "%d.eml" % next(numbers)), "wb") as f:
            f.write(envelope.original_content)
        return "250 OK"


def authenticate(server, session, envelope, mechanism, auth_data):
    return AuthResult(success=(auth_data.login.decode(), auth_data.password.decode()) == credentials, handled=False)


controller = Controller(Handler(), hostname="127.0.0.1", port=port,
                        authenticator=authenticate if credentials else None,
                        auth_required=credentials is not None, auth_require_tls=credentials is None)
controller.start()
print("listening on 127.0.0.1:%d" % port, flush=True)
threading.Event().wait()
