INSERT INTO Users VALUES (1, 'demo', 'demo@obsalia.example', 'Dana', 'Demo', '12 Main Street', 'Apt 3', 'Springfield', 'IL', '62701');
INSERT INTO Promotions VALUES (55, '55', 'Buy four Obsalia tires between {0} and {1} and send your claim postmarked no later than {2} to receive a rebate card for your soccer league. One claim per household.');
INSERT INTO SoccerLeagues VALUES (1, 'Springfield Youth Soccer', '2026-09-01', '2026-11-30', '2026-12-31');
INSERT INTO SubmitMethods VALUES (1, 'Online'), (2, 'Fax'), (3, 'Mail');
INSERT INTO Carts (CartID, UserID, PromotionID, VehicleYear, VehicleMake, VehicleModel, TireModel, TireSize)
  VALUES (1, 1, 55, '2021', 'Nordvik', 'Ranger Sport', 'Obsalia TrailGrip', '215/60R16');
INSERT INTO Profiles VALUES ('demo', 'CartID', '1'), ('demo', 'PromotionID', '55');
