INSERT INTO admin_login (user_name, user_password, deleted) VALUES ('admin', 'secret', 0), ('gone', 'secret', 1);
INSERT INTO voter_master (voter_name, voter_user_name, voter_pin) VALUES ('Ann Lee', 'ann', '1234');
